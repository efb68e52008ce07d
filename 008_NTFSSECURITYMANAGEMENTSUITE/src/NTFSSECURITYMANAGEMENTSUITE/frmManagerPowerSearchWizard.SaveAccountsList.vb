' Records the power search wizard's choices in report tables and collects the permissions checked
' in the wizard's tree views. Every save routine follows the same sequence: delete the rows
' already stored under the task name, open a connection, and open an empty recordset with a "1=2"
' filter so rows can be appended against the table's columns. It then adds one row per item and
' closes the recordset before the connection. Where both back ends are handled,
' ADConnectionManager.BackEndDatabase picks either the Access tables or their
' ManagerPowerSearch-prefixed SQL Server counterparts, along with the matching open and close
' helpers. Permission collection clears three lists, walks the trees recursively and sorts each
' checked node into one list by its tag prefix.
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports System.Text.RegularExpressions
Imports System.ServiceModel
Imports NTFSSECURITYMANAGEMENTSUITE.Collector_ServiceReference
Imports NTFSManager.Analyser
Imports Pelvera.NTFSSuite.DomainScanner
Imports Pelvera.NTFSSuite.DomainScanner.DomainScanner
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.ComponentModel
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NtfsSecurityReports
Imports NtfsSecurityReports.ReportHelpers

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Stores a single options row for the folder permission report of one task. The three flags
    ''' are only read, despite being ByRef, and are written as "Y" or "N" text.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, _
    ByRef blnHideIdenticalPermissions As Boolean, ByRef IncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
        On Error GoTo L1
        Dim dbs As Object = Nothing
        Dim rs As Object = Nothing
        Dim strHideIdenticalPermissions As String
        Dim strIncludeFiles As String = String.Empty
        Dim strExactPermissions As String = String.Empty
        ' Nothing is deleted or written when either the database path or the report ID is empty.
        If ISEmpty(strDBFullPath) = False And ISEmpty(strReportID) = False Then
            ' Existing options for this task are deleted before the connection opens, so if the
            ' open or the insert then fails, the task is left with no options row at all.
            Call NtfsSecurityReports.ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & Quotes(strTaskName))
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(dbs, strDBFullPath) Then
                ' The "WHERE 1=2" filter returns no rows, giving an empty recordset whose columns
                ' AddNew can fill.
                If OpenRecordsetEx(dbs, rs, "SELECT * FROM [ManagerPowerSearchtblFolderPermReportLevelOptions] WHERE 1=2") Then
                    ' For example, hide-identical True, include-files False and exact-permissions
                    ' True are stored as "Y", "N" and "Y".
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(IncludeFiles = True, "Y", "N")
                    strExactPermissions = IIf(blnExactPermissions = True, "Y", "N")
                    rs.AddNew()
                    rs("TaskName").Value = strTaskName
                    rs("ReportID").Value = strReportID
                    rs("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    rs("Include Files").Value = strIncludeFiles
                    rs("Show Exact Permissions").Value = strExactPermissions
                    rs.Update()
                    Call NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                End If
                Call NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
            End If
        End If
' Reached after a normal finish and, through Resume L0, after any error. Whichever of the
' recordset and connection is still set is passed to its close helper.
L0:
        If rs Is Nothing = False Then Call NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
        If dbs Is Nothing = False Then Call NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
        Exit Sub
' Any runtime error in the body jumps here and is logged with the routine name. Control then
' returns to the cleanup label instead of the error propagating to the caller.
L1:
        Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        Resume L0
    End Sub

    ''' <summary>
    ''' Rebuilds the three permission lists from scratch. They are cleared first so that nodes from
    ''' a previous pass that are now unchecked do not linger.
    ''' </summary>
    Sub CollectSelectedPermissions()
        Try
            Me.BasicPermissions.Clear()
            Me.AdvancedPermissions.Clear()
            Me.CommonPermissions.Clear()

            ' Each scope radio button that is checked has its own tree walked; with neither
            ' checked, the lists stay empty.
            If ScopeAllRadioButton.Checked = True Then
                For Each objNode As TreeNode In PermissionsTreeView.Nodes
                    ' A checked root is added here and again inside SearchSubNodes, which also
                    ' checks the node it is given. The Contains checks in
                    ' AddSelecetedPermisisonstoList keep such repeats out of the lists.
                    If objNode.Checked Then AddSelecetedPermisisonstoList(objNode)
                    SearchSubNodes(objNode)
                Next
            End If

            If ScopeFolderRadioButton.Checked = True Then
                For Each objNode As TreeNode In FolderTreeView.Nodes
                    If objNode.Checked Then AddSelecetedPermisisonstoList(objNode)
                    SearchSubNodes(objNode)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedPermissions")
        End Try
    End Sub

    ''' <summary>
    ''' Sorts one node into a list by its Tag, comparing case-insensitively: tags starting "b" go to
    ''' BasicPermissions, "a" to AdvancedPermissions and "F1" to CommonPermissions, and other tags
    ''' are dropped. For example, a node tagged "A12" with text "Read" adds "Read" to
    ''' AdvancedPermissions, once only.
    ''' </summary>
    Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim strTag As String = String.Empty
        Dim strPermissionName As String = String.Empty
        Try

            ' A node with no Tag yields Nothing here, so the StartsWith call below throws. The
            ' exception is caught and logged, and that node is skipped.
            strTag = CurrentNode.Tag

            ' Nodes tagged with a Root prefix never reach the lists, even when checked.
            If strTag.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) Then Return

            strPermissionName = CurrentNode.Text

            ' The node's text, not its tag, is what gets stored. Two nodes with the same text
            ' under different prefixes therefore land in different lists, but only once in each.
            If strTag.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Me.BasicPermissions.Contains(strPermissionName) = False Then Me.BasicPermissions.Add(strPermissionName)
            ElseIf strTag.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Me.AdvancedPermissions.Contains(strPermissionName) = False Then Me.AdvancedPermissions.Add(strPermissionName)
            ElseIf strTag.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) Then
                If Me.CommonPermissions.Contains(strPermissionName) = False Then Me.CommonPermissions.Add(strPermissionName)
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk: adds the node if checked, then for each child adds it if checked and
    ''' recurses into it, so every checked node at any depth is reached. Each checked child is
    ''' offered twice, once by the loop and once by the recursive call, and the Contains checks
    ''' absorb the repeat.
    ''' </summary>
    Sub SearchSubNodes(ByRef PresentNode As TreeNode)

        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objNode As TreeNode In PresentNode.Nodes
                    If objNode.Checked Then AddSelecetedPermisisonstoList(objNode)
                    SearchSubNodes(objNode)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one row per listed account for the task, using tblAccountsList on Access or
    ''' ManagerPowerSearchtblAccountsList on SQL Server. The Access path creates its own ADODB
    ''' objects through CreateObject. There is no error handling here, so a failure propagates to
    ''' the caller.
    ''' </summary>
    Sub SaveAccountsListForSearch(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim objDBX As Object = Nothing
        Dim objRs As Object = Nothing
        ' The Short counter limits the loop to row indices up to 32767; larger grids overflow it.
        Dim intCnt As Short
        Dim blnOpenDB As Boolean = False
        Dim blnOpenRS As Boolean = False

        ' Existing rows for this task are removed before writing, so the saved list replaces the
        ' previous one rather than extending it.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            objDBX = CreateObject("ADODB.Connection")
            blnOpenDB = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBX, strDBName)
        Else
            Call NtfsSecurityReports.ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            blnOpenDB = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBX, strDBName)
        End If

        If blnOpenDB = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRs = CreateObject("ADODB.Recordset")
                ' Access rows are appended through a forward-only recordset with optimistic
                ' locking.
                blnOpenRS = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objRs, "Select * from [tblAccountsList] where 1=2", objDBX, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRS = OpenRecordsetEx(objDBX, objRs, "Select * from [ManagerPowerSearchtblAccountsList] where 1=2")
            End If

            If blnOpenRS = True Then
                For intCnt = 0 To objListView.Rows.Count - 1
                    ' The grid's prompt row is skipped, so it is never stored as an account.
                    If objListView.Rows(intCnt).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                    objRs.AddNew()
                    ' When the task name is blank after trimming, the TaskName column is left
                    ' unset.
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRs("TaskName").Value = strTaskName
                    End If
                    ' strHostName is filled only while empty, so it takes the Tag of the first
                    ' stored row and reuses it for every later row. For example, with an empty
                    ' host name and row tags "\\SRV1" and "\\SRV2", both rows are stored with
                    ' "\\SRV1".
                    If ISEmpty(strHostName) = True Then
                        strHostName = objListView.Rows(intCnt).Tag
                    End If
                    objRs("ServerName").Value = strHostName
                    objRs("Account Name").Value = objListView.Rows(intCnt).Cells(0).Value
                    objRs("ReportID").Value = strReportID
                    objRs.Update()
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(objRs, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(objDBX)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBX)
            End If

        End If
        ' These closing calls run on every path, including when the connection never opened, and
        ' they follow the closes already made inside the block.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseRecordset(objRs, True)
        Else
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRs)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.ReportHelpers.CloseConnection(objDBX)
        Else
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBX)
        End If
    End Sub
    ''' <summary>
    ''' SQL Server-only variant of SaveAccountsListForSearch with the same row rules, including the
    ''' prompt-row skip. It is wrapped in Try so that errors are logged and the recordset and
    ''' connection closed instead of propagating.
    ''' </summary>
    Sub SaveAccountsListSQLSearch(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        '===================================================================================
        'Procedure Name     :   SaveAccountsListSQLSearch
        'Inputs             :   ByRef objListView As DataGridView, 
        '                       ByVal strTaskName As String, 
        '                       ByVal strReportID As String, 
        '                       ByVal strHostName As String, 
        '                       ByVal strDBName As String
        'Outputs            :   Nil
        'Returns            :   Nil
        'Description        :   Save list of accounts selected for NTFS Manager Search Report
        '===================================================================================
        Dim dbs As Object = Nothing
        Dim rs As Object = Nothing
        Dim intCnt As Short
        Try
            ' Rows for the task are deleted even if the connection below then fails to open.
            Call NtfsSecurityReports.ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(dbs, strDBName) = True Then
                If OpenRecordsetEx(dbs, rs, "Select * from [ManagerPowerSearchtblAccountsList] where 1=2") = True Then
                    ' As in SaveAccountsListForSearch, once strHostName is set from a row's Tag,
                    ' it is reused for all following rows.
                    For intCnt = 0 To objListView.Rows.Count - 1
                        If objListView.Rows(intCnt).Cells(0).Value = "Click here to add user or group accounts" Then Continue For

                        rs.AddNew()
                        If ISEmpty(Trim(strTaskName)) = False Then
                            rs("TaskName").Value = strTaskName
                        End If
                        If ISEmpty(strHostName) = True Then
                            strHostName = objListView.Rows(intCnt).Tag
                        End If
                        rs("ServerName").Value = strHostName
                        rs("Account Name").Value = objListView.Rows(intCnt).Cells(0).Value
                        rs("ReportID").Value = strReportID
                        rs.Update()
                    Next
                    Call NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                End If
                Call NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveAccountsListSQLSearch")
            Call NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
            Call NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
            Exit Sub
        Finally
            ' The recordset variable is cleared after every outcome, including the early Exit Sub
            ' in the Catch block.
            rs = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the two routines above, each row's server name comes from that row's own Tag, and the
    ''' prompt row is not skipped. On Error Resume Next means any failing statement is passed over
    ''' and the routine carries on with the next one.
    ''' </summary>
    Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        '===================================================================================
        'Procedure Name     :   SaveAccountsListForScanProfileSQLSearch
        'Inputs             :   ByRef objListView As DataGridView, 
        '                       ByVal strTaskName As String, 
        '                       ByVal strReportID As String, 
        '                       ByVal strDBName As String
        'Outputs            :   Nil
        'Returns            :   Nil
        'Description        :   Save list of accounts selected for NTFS Manager Search Report
        '===================================================================================
        On Error Resume Next
        Dim dbs As Object = Nothing
        Dim rs As Object = Nothing
        Dim intCnt As Short
        Call NtfsSecurityReports.ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(dbs, strDBName) = True Then
            If OpenRecordsetEx(dbs, rs, "Select * from [ManagerPowerSearchtblAccountsList] where 1=2") = True Then
                For intCnt = 0 To objListView.Rows.Count - 1
                    rs.AddNew()
                    If ISEmpty(Trim(strTaskName)) = False Then
                        rs("TaskName").Value = strTaskName
                    End If
                    Dim strHostName As String = String.Empty
                    strHostName = objListView.Rows(intCnt).Tag
                    ' Rows without a Tag skip the prefix removal. For example, the tag "\\FS01" is
                    ' stored as "FS01", while "FS01" is stored unchanged.
                    If String.IsNullOrEmpty(strHostName) = False Then
                        If strHostName.StartsWith("\\") Then
                            strHostName = strHostName.Remove(0, 2)
                        End If
                    End If
                    rs("ServerName").Value = strHostName
                    rs("Account Name").Value = objListView.Rows(intCnt).Cells(0).Value
                    rs("ReportID").Value = strReportID
                    rs.Update()
                Next
                Call NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
            End If
            Call NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
        End If
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Records the hosts to enumerate for a permissions report task, one row per entry in
    ''' HostCollection, in the Manager Power Search database chosen by the back end. The enum type,
    ''' host option and profile name are copied onto each row, and strEnumType and HostCollection
    ''' are only read despite being ByRef.
    ''' </summary>
    Private Sub AddHostsForPermissionsReports(ByRef strEnumType As String, ByRef HostCollection As List(Of String), ByVal strTaskName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)
        ' Hosts for performing enumerations for permission reports are stored in DB in interactive way
        Dim dbs As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnOpenDB As Boolean = False
        Dim blnOpenRS As Boolean = False
        Dim strHostName As String
        Dim strReportName As String
        Dim strHost As String
        Dim HostEntry As String
        Try
            ' If the back end is neither Access nor SQL Server, no connection opens and nothing is
            ' written.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                dbs = CreateObject("ADODB.Connection")
                blnOpenDB = NtfsSecurityReports.ReportHelpers.OpenConnection(dbs, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpenDB = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(dbs, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If

            If blnOpenDB = True Then

                strReportName = strTaskName
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Deletion is scoped to both the task name and the enum object type, so rows
                    ' stored for the same task under other enum types are kept.
                    dbs.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumType), , mGlob.adExecuteNoRecords)
                    rs = CreateObject("ADODB.Recordset")
                    blnOpenRS = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where 1=2", dbs, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    dbs.Execute("Delete from [ManagerPowerSearchtblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strEnumType), , mGlob.adExecuteNoRecords)
                    blnOpenRS = OpenRecordsetEx(dbs, rs, "Select * from [ManagerPowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If blnOpenRS = True Then
                    ' Each entry is stored as given in Host Name, duplicates included. The Report
                    ' Name column repeats the task name on every row.
                    For Each HostEntry In HostCollection
                        strHost = Nothing
                        strHostName = HostEntry
                        strHost = Mid(strHostName, InStr(strHostName, "\") + 1)
                        rs.AddNew()
                        rs("TaskName") = strTaskName
                        rs("Host Name") = strHostName
                        rs("Report Name") = strReportName
                        rs("Enum Object Type") = strEnumType
                        rs("HostOption") = intHostOption
                        rs("ProfileName") = strProfileName
                        rs.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        NtfsSecurityReports.ReportHelpers.CloseRecordset(rs, True)
                    Else
                        NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(dbs)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(dbs)
                End If
            End If
        Catch ex As Exception
            ' On failure the error is logged, and CloseDbObjectsQuietly is handed both objects
            ' along with the flags recording which of them were opened.
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            CloseDbObjectsQuietly(dbs, rs, blnOpenRS, blnOpenDB)
        End Try
    End Sub

End Class
End Namespace
