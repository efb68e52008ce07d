' Saves the user and group accounts and the target hosts chosen in the grant-permission wizard to
' the backend database, keyed by task name. Each save routine first removes the rows already
' stored for the task, so saving again replaces the list instead of adding to it. It then opens a
' connection and an empty recordset, adds one row per list entry, and closes the recordset before
' the connection. The routines differ in the source control (ListView or DataGridView), in the
' backend they handle (Access through ADODB objects created here, SQL Server through the Ex
' helpers, or either one chosen at run time), and in where the server name comes from.
' AddHostsForObjectEnumeration stores hosts the same way, scoped by both task and enumeration
' object type.
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Friend Class GrantPermissionWizard
    Inherits System.Windows.Forms.Form
#Region "Grant Permission Module"

#Region "SaveAccountsList Function"

    ''' <summary>
    ''' Copies a ListView's accounts into the SQL Server search accounts table. On Error Resume Next
    ''' means a failing statement is skipped rather than stopping the routine, so later rows can
    ''' still be written after an earlier one fails.
    ''' </summary>
    Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim i As Short
        Dim objConnection, objRecordSet As Object
        objConnection = Nothing
        objRecordSet = Nothing
        ' Clears this task's earlier rows before any insert, so repeating the save with the same
        ' task name does not create duplicates.
        Call ReportHelpers.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
        If ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then
            ' The condition 1=2 never matches, so the recordset opens with the table's columns but
            ' no rows, and is used only to append with AddNew.
            If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2") Then
                ' The index is a Short, so the loop can only address items up to index 32767.
                For i = 0 To objListView.Items.Count - 1
                    objRecordSet.AddNew()
                    ' TaskName is filled only when the name is not blank after trimming; otherwise
                    ' the column keeps whatever default the table gives it.
                    If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then objRecordSet("TaskName").Value = strTaskName
                    Dim serverName As String = String.Empty
                    ' The server comes from the Tag of the second subitem (column 1), not from the
                    ' text shown in the list.
                    serverName = objListView.Items(i).SubItems(1).Tag
                    If Not String.IsNullOrEmpty(serverName) Then
                        ' Strips a leading UNC prefix, e.g. "\\FS01" becomes "FS01"; a missing or
                        ' empty Tag is written unchanged.
                        If serverName.StartsWith("\\") Then
                            serverName = serverName.Remove(0, 2)
                        End If
                    End If
                    objRecordSet("ServerName").Value = serverName
                    objRecordSet("Account Name").Value = objListView.Items(i).Text
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next i
                ' The recordset is closed before the connection it belongs to.
                Call ReportHelpers.CloseRecordsetEx(objRecordSet)
            End If
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
        objRecordSet = Nothing
    End Sub


    ''' <summary>
    ''' Saves grid accounts for a grant task on whichever backend is configured, choosing the delete
    ''' method, table name prefix and open/close helpers from ADConnectionManager.BackEndDatabase at
    ''' each step.
    ''' </summary>
    Sub SaveAccountsListForGrant(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim bResult As Boolean
        Dim i As Short
        Dim objConnection, objRecordSet As Object
        objConnection = Nothing
        objRecordSet = Nothing
        bResult = False
        Dim bopen As Boolean = False
        ' Access uses the plain table name and a connection created here; SQL Server uses the
        ' PermissionManager-prefixed table and lets OpenDBConnectionEx supply the connection.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.DeleteTableRows("tblGrantAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            bResult = ReportHelpers.OpenConnection(objConnection, strDBName)
        Else
            Call ReportHelpers.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            bResult = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
        End If
        If bResult Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRecordSet = CreateObject("ADODB.Recordset")
                ' Forward-only with optimistic locking is enough here because rows are only
                ' appended, never read back.
                bopen = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblGrantAccountsList] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            Else
                bopen = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblGrantAccountsList] where 1=2")
            End If
            If bopen Then
                For i = 0 To objListView.Rows.Count - 1
                    ' Skips the grid's prompt row, whose first cell holds this fixed text rather
                    ' than an account.
                    If objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                    objRecordSet.AddNew()
                    If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then objRecordSet("TaskName").Value = strTaskName
                    ' strHostName is the parameter itself, so once a row's Tag fills it with a
                    ' value ISEmpty accepts, every later row reuses that same host instead of
                    ' reading its own Tag; for example, with an empty argument and a first row
                    ' tagged "SRV1", every row is saved with "SRV1".
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                        strHostName = objListView.Rows(i).Tag
                    End If
                    objRecordSet("ServerName").Value = strHostName
                    objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next i
                ' The Access close helper gets True as its add option, matching a recordset opened
                ' only to add rows.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Dim bIsAddOption As Boolean = True
                    Call ReportHelpers.CloseRecordset(objRecordSet, bIsAddOption)
                Else
                    Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objConnection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
        ' The close helpers run again here outside the bResult check, so they are also reached
        ' when the connection or recordset failed to open.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Dim bIsAddOption As Boolean = True
            Call ReportHelpers.CloseRecordset(objRecordSet, bIsAddOption)
        Else
            Call ReportHelpers.CloseRecordsetEx(objRecordSet)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.CloseConnection(objConnection)
        Else
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        End If

    End Sub


    ''' <summary>
    ''' SQL Server-only version of the grant save with the same placeholder skip and host fallback,
    ''' but it handles errors with Try/Catch instead of On Error Resume Next.
    ''' </summary>
    Sub SaveAccountsListSQLforGrant(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim i As Short
        Dim objConnection, objRecordSet As Object

        objConnection = Nothing
        objRecordSet = Nothing
        Dim strQuery As String = String.Empty
        Try
            Call ReportHelpers.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            If ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then

                If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblGrantAccountsList] where 1=2") Then
                    For i = 0 To objListView.Rows.Count - 1
                        If objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                        objRecordSet.AddNew()
                        If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then objRecordSet("TaskName").Value = strTaskName
                        ' As in SaveAccountsListForGrant, the first accepted row Tag overwrites
                        ' strHostName and is then reused for all later rows.
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                            strHostName = objListView.Rows(i).Tag
                        End If
                        objRecordSet("ServerName").Value = strHostName
                        objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                        objRecordSet("ReportID").Value = strReportID
                        objRecordSet.Update()
                    Next i
                    Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "SaveAccountsListSQLforGrant")
            Call ReportHelpers.CloseRecordsetEx(objRecordSet)
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        Finally
            ' Runs on success and failure alike, releasing this routine's reference to the
            ' recordset.
            objRecordSet = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Access-only scan-profile save. Unlike the grant saves, it takes no host argument and reads
    ''' each row's own Tag as its server.
    ''' </summary>
    Sub SaveAccountsListForScanProfileGrant(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim i As Short
        Dim objConnection, objRecordSet As Object
        objConnection = Nothing
        objRecordSet = Nothing
        Call ReportHelpers.DeleteTableRows("tblGrantAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
        objConnection = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(objConnection, strDBName) Then
            objRecordSet = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblGrantAccountsList] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                For i = 0 To objListView.Rows.Count - 1
                    ' Skips the grid's prompt row as in the other grid saves.
                    If objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                    objRecordSet.AddNew()
                    If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then objRecordSet("TaskName").Value = strTaskName
                    Dim serverName As String = String.Empty
                    serverName = objListView.Rows(i).Tag
                    ' Removes a leading "\\" so the stored server is the bare name, e.g. "\\SRV2"
                    ' becomes "SRV2".
                    If Not String.IsNullOrEmpty(serverName) Then
                        If serverName.StartsWith("\\") Then
                            serverName = serverName.Remove(0, 2)
                        End If
                    End If
                    objRecordSet("ServerName").Value = serverName
                    objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next i
                Dim bIsAddOption As Boolean = True
                ' True is passed as the add option because the recordset was used only for
                ' appending.
                Call ReportHelpers.CloseRecordset(objRecordSet, bIsAddOption)
            End If
            Call ReportHelpers.CloseConnection(objConnection)
        End If
    End Sub

    ''' <summary>
    ''' SQL Server counterpart of SaveAccountsListForScanProfileGrant: same row handling and per-row
    ''' server from Tag, but it uses the prefixed table and the Ex connection helpers.
    ''' </summary>
    Sub SaveAccountsListForScanProfileSQLGrant(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' With On Error Resume Next, a failing statement is skipped and the routine carries on, so
        ' a partial list can be saved.
        On Error Resume Next
        Dim i As Short
        Dim objConnection, objRecordSet As Object

        objConnection = Nothing
        objRecordSet = Nothing
        Call ReportHelpers.ZapSQLTable("[PermissionManagertblGrantAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
        If ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then
            ' The empty result from 1=2 gives a column-only recordset for appending rows.
            If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblGrantAccountsList] where 1=2") Then
                For i = 0 To objListView.Rows.Count - 1
                    If objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                    objRecordSet.AddNew()
                    If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then objRecordSet("TaskName").Value = strTaskName
                    Dim serverName As String = String.Empty
                    serverName = objListView.Rows(i).Tag
                    If Not String.IsNullOrEmpty(serverName) Then
                        If serverName.StartsWith("\\") Then
                            serverName = serverName.Remove(0, 2)
                        End If
                    End If
                    objRecordSet("ServerName").Value = serverName
                    objRecordSet("Account Name").Value = objListView.Rows(i).Cells(0).Value
                    objRecordSet("ReportID").Value = strReportID
                    objRecordSet.Update()
                Next i
                Call ReportHelpers.CloseRecordsetEx(objRecordSet)
            End If
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
        objRecordSet = Nothing
    End Sub

#End Region

#End Region

#Region "Add hosts for Share and NTFS Scan option"

    ''' <summary>
    ''' Stores each host in strHostsArray for the given task and enumeration object type, together
    ''' with the host option and profile name. The database name comes from GObj_DataHandler, using
    ''' DbName for Access and SingleSQLDbName for SQL Server.
    ''' </summary>
    Private Sub AddHostsForObjectEnumeration(ByRef strEnumObject As String, ByRef strHostsArray As List(Of String), ByVal strTaskName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)
        Dim bResult As Boolean
        Dim objConnection, objRecordSet As Object
        objConnection = Nothing
        objRecordSet = Nothing

        bResult = False
        Dim bOpen As Boolean
        bOpen = False
        Try
            ' If the backend is neither Access nor SQL Server, bResult stays False and nothing is
            ' deleted or written.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                bResult = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bResult = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If bResult Then
                Dim strRptName As String
                Dim strHostName As String
                Dim strNewHostName As String
                ' The report name stored with each host is the task name itself.
                strRptName = strTaskName
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The delete is limited to this task and this enumeration object type, so
                    ' hosts saved for another object type under the same task name are kept;
                    ' adExecuteNoRecords tells ADO that the command returns no rows.
                    objConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObject), , adExecuteNoRecords)
                    objRecordSet = CreateObject("ADODB.Recordset")
                    bOpen = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from tblGrantHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' Same scoped delete against the PermissionManager-prefixed table on SQL
                    ' Server.
                    objConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObject), , adExecuteNoRecords)
                    bOpen = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
                End If
                If bOpen Then
                    For Each strHostName In strHostsArray
                        strNewHostName = Nothing
                        strNewHostName = strHostName
                        strNewHostName = Mid(strNewHostName, InStr(strNewHostName, "\") + 1)

                        objRecordSet.AddNew()
                        ' Fields are set through the recordset's default property instead of
                        ' .Value; the host is stored exactly as given in the list.
                        objRecordSet("TaskName") = strTaskName
                        objRecordSet("Host Name") = strHostName
                        objRecordSet("Report Name") = strRptName
                        objRecordSet("Enum Object Type") = strEnumObject
                        ' Every row of one call gets the same host option and profile name.
                        objRecordSet("HostOption") = intHostOption
                        objRecordSet("ProfileName") = strProfileName
                        objRecordSet.Update()
                    Next
                    ' The close helpers are matched to the backend the recordset was opened with.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Logs the error, then closes the recordset and connection with the helpers for the
            ' configured backend so neither stays open after a failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmGrantPermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRecordSet, True)
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordSet)
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
