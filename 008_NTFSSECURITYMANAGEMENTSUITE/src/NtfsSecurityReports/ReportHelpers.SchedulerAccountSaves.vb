' Saves the accounts shown in a list control to a database table so that a scheduled task can find
' them later by task name. Each sub first deletes the task's existing rows, then opens a
' connection and an empty recordset. It appends one row per list entry, and adds a "Same as
' parent" row when blnHideIdenticalPermissions is False. It then closes the recordset and the
' connection. The Access and SQL backends take different helper calls for every step, chosen by
' ADConnectionManager.BackEndDatabase. Any exception is caught and logged, so callers get no
' signal of failure.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Writes a ListView's accounts to the revoke table for strTaskName. The Int16 counter limits
    ''' the loop to 32767 items; a longer list raises an overflow that the Catch logs, and the rows
    ''' already updated stay in the table.
    ''' </summary>
    Public Sub SaveRevokeAccountsListForScanProfileTaskScheduler(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        '-> Declare variables
        Dim i As Int16
        ' Late-bound so the same variable can hold whichever connection object the backend's
        ' helpers work with.
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        ' True only when the connection opened; every later step depends on it.
        Dim blnFound As Boolean = False
        Dim blnRes As Boolean = False
        ' Any exception from here on, including one raised partway through the loop, goes to the
        ' log only and is not rethrown.
        Try
            '-> Delete data from table if we already have it
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The delete runs before the connection opens, so the task's old rows are removed
                ' even when the later open or insert fails. It matches on TaskName alone, so rows
                ' under any ReportID for this task are cleared.
                Call DeleteTableRows("tblRevokeManagerAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
                ' Only the Access path creates the ADODB connection here; the SQL path leaves that
                ' to OpenDBConnectionEx.
                objConnection = CreateObject("ADODB.Connection")
                blnFound = OpenConnection(objConnection, strDBName)
            Else
                Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                ' Opens the connection for the SQL backend; the returned flag decides whether
                ' anything is written.
                blnFound = OpenDBConnectionEx(objConnection, strDBName)
            End If
            '-> Check if we found proper db
            If blnFound = True Then
                '-> Open recordset
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' On Access, the recordset object is created here before OpenRecordSet opens
                    ' it.
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' "where 1=2" matches no row, which yields an empty recordset that still
                    ' carries the table's columns for AddNew; the optimistic lock allows rows to
                    ' be added through it.
                    blnRes = OpenRecordSet(objRecordset, "Select * from [tblRevokeManagerAccountsList] where 1=2", objConnection, _
                    CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRes = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAccountsList] where 1=2")
                End If
                '-> Check if we have opened recordset
                Dim strTemp As String
                ' When the recordset fails to open, no rows are written, but the connection below
                ' is still closed.
                If blnRes = True Then
                    '-> LOOP THROUGH LISTVIEW
                    For i = 0 To objListView.Items.Count - 1
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Preapare and save server name
                        strTemp = objListView.Items(i).Tag
                        ' Drops a leading UNC "\\" so that only the server name is stored; for
                        ' example "\\FS01" becomes "FS01".
                        If String.IsNullOrEmpty(strTemp) = False AndAlso strTemp.StartsWith("\\") Then strTemp = strTemp.Remove(0, 2)
                        ' When the Tag is empty, ServerName is not assigned and the new row keeps
                        ' the field's default.
                        If String.IsNullOrEmpty(strTemp) = False Then objRecordset("ServerName").Value = strTemp
                        '-> Store account
                        objRecordset("Account Name").Value = objListView.Items(i).Text
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    Next i
                    '-> Handle hide identical permissions
                    If blnHideIdenticalPermissions = False Then
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Store account
                        objRecordset("Account Name").Value = "Same as parent"
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    End If
                    '-> Close connection
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' The recordset is closed with the helper that matches the backend that
                        ' opened it, and before the connection closes.
                        Call CloseRecordset(objRecordset, True)
                    Else
                        Call CloseRecordsetEx(objRecordset)
                    End If
                End If
                '-> Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Reached whether or not the recordset opened, so the connection opened above
                    ' is released in both cases.
                    Call CloseConnection(objConnection)
                Else
                    Call CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the caught exception's details; the entry is
            ' labeled with this sub's name.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveRevokeAccountsListForScanProfileTaskScheduler")
        End Try
    End Sub


    ''' <summary>
    ''' DataGridView form of the revoke save. The account comes from the first cell and the server
    ''' from the row Tag. The placeholder prompt row and the grid's new (empty) row are skipped.
    ''' </summary>
    Public Sub SaveRevokeAccountsListForScanProfileTaskSchedulerBR(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        '-> Declare variables
        Dim i As Int16
        ' Late-bound for the same reason as in the ListView version: it holds whichever connection
        ' object the backend's helpers work with.
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRes As Boolean = False
        ' Same delete, open, append and close sequence as the ListView version; only where the
        ' rows are read from differs.
        Try
            '-> Delete data from table if we already have it
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Clears this task's revoke rows before anything is written, even if the
                ' connection later fails.
                Call DeleteTableRows("tblRevokeManagerAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
                objConnection = CreateObject("ADODB.Connection")
                blnFound = OpenConnection(objConnection, strDBName)
            Else
                Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                blnFound = OpenDBConnectionEx(objConnection, strDBName)
            End If
            '-> Check if we found proper db
            If blnFound = True Then
                '-> Open recordset
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' On Access, the recordset object is created here before OpenRecordSet opens
                    ' it.
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' An empty recordset with the table's columns, used only to append rows.
                    blnRes = OpenRecordSet(objRecordset, "Select * from [tblRevokeManagerAccountsList] where 1=2", objConnection, _
                    CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRes = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAccountsList] where 1=2")
                End If
                '-> Check if we have opened recordset
                Dim strTemp As String
                ' Inside the loop, the grid's new-row slot and the row whose first cell holds the
                ' prompt text are skipped, so neither becomes a record. The Int16 counter has the
                ' same 32767-row limit as the ListView version.
                If blnRes = True Then
                    '-> LOOP THROUGH LISTVIEW
                    For i = 0 To (objListView.Rows.Count - 1)
                        '-> Check if not new account row
                        If objListView.Rows(i).IsNewRow OrElse objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts" Then Continue For
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Preapare and save server name
                        strTemp = objListView.Rows(i).Tag
                        ' Row.Tag is the server source here; a leading "\\" is removed as in the
                        ' ListView version.
                        If String.IsNullOrEmpty(strTemp) = False AndAlso strTemp.StartsWith("\\") Then strTemp = strTemp.Remove(0, 2)
                        ' When the Tag is empty, ServerName is not assigned and the row keeps the
                        ' field's default.
                        If String.IsNullOrEmpty(strTemp) = False Then objRecordset("ServerName").Value = strTemp
                        '-> Store account
                        objRecordset("Account Name").Value = objListView.Rows(i).Cells(0).Value
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    Next i
                    '-> Handle hide identical permissions
                    If blnHideIdenticalPermissions = False Then
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Store account
                        objRecordset("Account Name").Value = "Same as parent"
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    End If
                    '-> Close connection
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' The recordset is closed before the connection, with the helper that
                        ' matches the backend.
                        Call CloseRecordset(objRecordset, True)
                    Else
                        Call CloseRecordsetEx(objRecordset)
                    End If
                End If
                '-> Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Runs even when the recordset failed to open, so the connection is not left
                    ' open.
                    Call CloseConnection(objConnection)
                Else
                    Call CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Logs under the ListView version's sub name, so log entries from the two revoke saves
            ' cannot be told apart.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveRevokeAccountsListForScanProfileTaskScheduler")
        End Try
    End Sub


    ''' <summary>
    ''' Writes the same ListView data as the revoke version, but into tblManagerAccountsList.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileTaskScheduler(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        '-> Declare variables
        Dim i As Int16
        ' Late-bound so it can hold either backend's connection object.
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnFound As Boolean = False
        Dim blnRes As Boolean = False
        ' Same sequence and the same 32767-item Int16 limit as the revoke ListView save.
        Try
            '-> Delete data from table if we already have it
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Clears this task's rows from the manager table before the connection opens, so
                ' they are removed even if the insert later fails.
                Call DeleteTableRows("tblManagerAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
                objConnection = CreateObject("ADODB.Connection")
                blnFound = OpenConnection(objConnection, strDBName)
            Else
                Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                blnFound = OpenDBConnectionEx(objConnection, strDBName)
            End If
            '-> Check if we found proper db
            If blnFound = True Then
                '-> Open recordset
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' On Access, the recordset object is created here before OpenRecordSet opens
                    ' it.
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' The "where 1=2" query gives an empty, column-complete recordset to append
                    ' to.
                    blnRes = OpenRecordSet(objRecordset, "Select * from [tblManagerAccountsList] where 1=2", objConnection, _
                    CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRes = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerAccountsList] where 1=2")
                End If
                '-> Check if we have opened recordset
                Dim strTemp As String
                ' When the recordset fails to open, nothing is written, but the connection below
                ' still closes.
                If blnRes = True Then
                    '-> LOOP THROUGH LISTVIEW
                    For i = 0 To objListView.Items.Count - 1
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Preapare and save server name
                        strTemp = objListView.Items(i).Tag
                        ' Removes a leading "\\" so that only the server name is stored; "\\FS01"
                        ' becomes "FS01".
                        If String.IsNullOrEmpty(strTemp) = False AndAlso strTemp.StartsWith("\\") Then strTemp = strTemp.Remove(0, 2)
                        ' When the Tag is empty, ServerName is left unset.
                        If String.IsNullOrEmpty(strTemp) = False Then objRecordset("ServerName").Value = strTemp
                        '-> Store account
                        objRecordset("Account Name").Value = objListView.Items(i).Text
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    Next i
                    '-> Handle hide identical permissions
                    If blnHideIdenticalPermissions = False Then
                        '-> Add new
                        objRecordset.AddNew()
                        '-> Save task name
                        If ISEmpty(Trim(strTaskName)) = False Then objRecordset("TaskName").Value = strTaskName
                        '-> Store account
                        objRecordset("Account Name").Value = "Same as parent"
                        '-> Save report id
                        objRecordset("ReportID").Value = strReportID
                        '-> Save current record
                        objRecordset.Update()
                    End If
                    '-> Close connection
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' The recordset is closed first, with the helper that matches the backend.
                        Call CloseRecordset(objRecordset, True)
                    Else
                        Call CloseRecordsetEx(objRecordset)
                    End If
                End If
                '-> Close connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Reached whether or not the recordset opened.
                    Call CloseConnection(objConnection)
                Else
                    Call CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' The log label here differs from the sub's own name, so search the log for
            ' "SaveAccountsListForScanProfileGrant" to find entries from this sub.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveAccountsListForScanProfileGrant")
        End Try
    End Sub

End Module
End Namespace
