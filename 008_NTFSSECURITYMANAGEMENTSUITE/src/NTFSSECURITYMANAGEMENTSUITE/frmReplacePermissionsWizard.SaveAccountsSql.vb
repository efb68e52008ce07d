' Copies wizard selections into database tables: account names from list controls go to per-task
' account tables, and chosen hosts go to the host-enumeration table of the configured Access or
' SQL Server back end. Every writer follows the same order: clear the matching rows, open a
' connection, open an empty recordset on the target table, add one row per item with
' AddNew/Update, then close the recordset before the connection. The three SQL account savers log
' failures through WriteToLog and close what they opened. ReplaceHostsForObjectEnum has no
' handler, so its errors reach the caller, and the scan-profile saver continues past errors
' through On Error Resume Next.
Imports Microsoft.Win32


Imports System.DirectoryServices.ActiveDirectory
Imports System.Text.RegularExpressions
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices.Marshal

Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.SecurityDescriptors


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Writes each ListView item's text as an account row in [PowerSearchtblAccountsList], tagged
    ''' with the task, host and report ID. Before inserting, it passes a TaskName filter to
    ''' ZapSQLTable, so a repeat save for the same task acts on that task's rows again.
    ''' </summary>
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        ' The index is a Short, so a list of more than 32767 items overflows it; the exception
        ' goes to the Catch block and is logged.
        Dim lngIndex As Short
        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing
        Dim strEntry As String = String.Empty
        Try
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, strDBName) Then
                ' The condition 1=2 is never true, so the recordset opens with the table's columns
                ' but no rows and serves only as a target for AddNew.
                If OpenRecordsetEx(objDBConnection, objList, "Select * from [PowerSearchtblAccountsList] where 1=2") Then
                    For lngIndex = 0 To objListView.Items.Count - 1
                        objList.AddNew()
                        ' TaskName is filled only when ISEmpty reports the trimmed name as
                        ' non-empty; otherwise the column keeps its database default for that row.
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then objList("TaskName").Value = strTaskName
                        objList("ServerName").Value = strHostName
                        objList("Account Name").Value = objListView.Items(lngIndex).Text
                        objList("ReportID").Value = strReportID
                        objList.Update()
                    Next lngIndex
                    ' The recordset is closed before the connection; the Catch block repeats both
                    ' closes for the case where the loop fails partway.
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If

        Catch ex As Exception

            ' Inside a Catch block the Err object holds the caught exception, so Err.Number and
            ' Err.Description describe ex.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveAccountsListSQLSearch")
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
        Finally
            objList = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Same steps as SaveAccountsListSQLSearch, but the target table is
    ''' [PermissionManagertblReplaceUserAccountsList], which holds the user-account list of the
    ''' replace wizard.
    ''' </summary>
    Public Sub SaveUserAccountsListSQLforReplace(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim lngIndex As Short
        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing
        Dim strEntry As String = String.Empty
        Try
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceUserAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, strDBName) Then
                ' An empty schema-only recordset, as in the search saver; rows are added to it one
                ' ListView item at a time.
                If OpenRecordsetEx(objDBConnection, objList, "Select * from [PermissionManagertblReplaceUserAccountsList] where 1=2") Then
                    For lngIndex = 0 To objListView.Items.Count - 1
                        objList.AddNew()
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then objList("TaskName").Value = strTaskName
                        objList("ServerName").Value = strHostName
                        objList("Account Name").Value = objListView.Items(lngIndex).Text
                        objList("ReportID").Value = strReportID
                        objList.Update()
                    Next lngIndex
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveUserAccountsListSQLforReplace")
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
        Finally
            objList = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Saves accounts from a DataGridView into [PermissionManagertblReplaceAccountsList], reading
    ''' the account from the first cell of each row. Unlike the ListView savers, it skips the prompt
    ''' row, and the server name can come from each row.
    ''' </summary>
    Public Sub SaveAccountsListSQLforReplace(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim lngIndex As Short
        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing
        Dim strEntry As String = String.Empty
        Try
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, strDBName) Then
                If OpenRecordsetEx(objDBConnection, objList, "Select * from [PermissionManagertblReplaceAccountsList] where 1=2") Then
                    For lngIndex = 0 To objListView.Rows.Count - 1
                        ' The grid has a prompt row whose first cell holds the add-accounts text;
                        ' it is not an account, so it produces no database row.
                        If ((objListView.Rows(lngIndex).Cells(0).Value = "Click here to add user or group accounts")) Then Continue For
                        objList.AddNew()
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then objList("TaskName").Value = strTaskName
                        objList("ServerName").Value = strHostName
                        ' ServerName is written twice: first with the passed host, then
                        ' overwritten from the row's Tag when ISEmpty reports the host as empty.
                        ' Rows can therefore carry different servers when no single host is given.
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                            ' When no host name is passed in, it is read from each row's Tag.
                            objList("ServerName").Value = CStr(objListView.Rows(lngIndex).Tag)
                        End If
                        objList("Account Name").Value = objListView.Rows(lngIndex).Cells(0).Value
                        objList("ReportID").Value = strReportID
                        objList.Update()
                    Next lngIndex
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveAccountsListSQLforReplace")
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
        Finally
            objList = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Records one host for the task and object type in the replace-hosts table of whichever back
    ''' end is configured, then saves the report's host input option as taken from the network.
    ''' strHostName and strObjectName are ByRef but are only read here.
    ''' </summary>
    Private Sub AddServersForPermissionsReportsInDBInteractive(ByRef strHostName As String, ByRef strObjectName As String, ByVal strTaskName As String, ByVal lngHostOption As Integer, ByVal strProfileName As String)
        Dim blnConnection As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing
        Dim blnListUpdated As Boolean
        Dim strHostNameWithoutSlashes As String
        Dim strReportName As String = String.Empty
        Dim strTempReportName As String = String.Empty
        Try
            blnConnection = False
            blnListUpdated = False

            ' The configured back end decides both the database name and the connection helper. If
            ' neither Access nor SQL Server matches, blnConnection stays False and the method does
            ' nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection = CreateObject("ADODB.Connection")
                blnConnection = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnection = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If blnConnection = True Then
                ' The task name doubles as the report name, both for the Report Name column and
                ' for the later SavePermissionReportHostInputOption call.
                strTempReportName = strTaskName

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' The Delete removes only rows matching both the task and the object type, so
                    ' host rows saved for other object types of the same task are kept. The Access
                    ' table has no PermissionManager prefix.
                    objDBConnection.Execute("Delete from [tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectName), , adExecuteNoRecords)
                    objList = CreateObject("ADODB.Recordset")
                    ' Access uses a forward-only cursor with optimistic locking, which is enough
                    ' to append new rows to the empty recordset.
                    blnListUpdated = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objList, "Select * from tblReplaceHostsListForObjectEnum where 1=2", objDBConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    objDBConnection.Execute("Delete from [PermissionManagertblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectName), , adExecuteNoRecords)
                    blnListUpdated = OpenRecordsetEx(objDBConnection, objList, "Select * from [PermissionManagertblReplaceHostsListForObjectEnum] where 1=2")

                End If

                ' If the recordset did not open, no row is added, but the connection is still
                ' closed and the host input option is still saved.
                If blnListUpdated = True Then

                    strHostNameWithoutSlashes = strHostName

                    objList.AddNew()
                    objList("TaskName") = strTaskName
                    objList("Host Name") = strHostNameWithoutSlashes
                    objList("Report Name") = strTempReportName
                    objList("Enum Object Type") = strObjectName
                    ' HostOption stores the caller's lngHostOption as given, unlike
                    ' ReplaceHostsForObjectEnum, which writes a fixed value.
                    objList("HostOption") = lngHostOption
                    objList("ProfileName") = strProfileName
                    objList.Update()

                    ' Each back end uses its own close helper, matching the helper that opened the
                    ' recordset.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        NtfsSecurityReports.ReportHelpers.CloseRecordset(objList, True)
                    Else
                        NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
                    End If


                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
                End If

                ' Runs only after a successful connection and after that connection is closed, so
                ' it does not share the connection used above.
                NtfsSecurityReports.ReportHelpers.SavePermissionReportHostInputOption(strTempReportName, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, Nothing, 0, True, strTaskName)

            End If


        Catch ex As Exception
            ' Unlike the SQL account savers, this handler does not close the recordset or
            ' connection, so the Catch block only logs the error.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddServersForPermissionsReportsInDBInteractive")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the hosts stored for a task and object type with the entries of lstHostNames, one
    ''' row per entry. It has no error handler, so a failure in the delete or the loop reaches the
    ''' caller, and the connection is not closed.
    ''' </summary>
    Private Sub ReplaceHostsForObjectEnum(ByVal strTaskName As String, ByRef strObjectName As String, ByRef lstHostNames As List(Of String), ByVal strProfileName As String)
        Dim blnConnection As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing
        Dim blnListUpdated As Boolean
        Dim strReportName As String
        Dim strHostNameForConnection As String

        blnConnection = False
        blnListUpdated = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objDBConnection = CreateObject("ADODB.Connection")
            blnConnection = NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnConnection = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objDBConnection, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
        End If


        If blnConnection = True Then

            ' The task name is used as the report name in the Delete filter and in the TaskName
            ' column; this method writes no Report Name column.
            strReportName = strTaskName

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' The Delete matches both task and object type, so hosts saved for other object
                ' types of the same task are kept.
                objDBConnection.Execute("Delete from [tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectName), , adExecuteNoRecords)

                objList = CreateObject("ADODB.Recordset")
                blnListUpdated = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objList, "Select * from tblReplaceHostsListForObjectEnum where 1=2", objDBConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                objDBConnection.Execute("Delete from [PermissionManagertblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjectName), , adExecuteNoRecords)
                blnListUpdated = OpenRecordsetEx(objDBConnection, objList, "Select * from [PermissionManagertblReplaceHostsListForObjectEnum] where 1=2")

            End If

            If blnListUpdated = True Then
                ' Each list entry is stored exactly as given in Host Name; duplicate entries
                ' become duplicate rows, and an empty list leaves the task with no hosts for this
                ' object type.
                For Each strHost As String In lstHostNames
                    Dim strHostNameWithoutDomain As String = Nothing
                    strHostNameForConnection = strHost
                    strHostNameWithoutDomain = Mid(strHostNameForConnection, InStr(strHostNameForConnection, "\") + 1)

                    objList.AddNew()
                    objList("Host Name") = strHostNameForConnection
                    objList("TaskName") = strReportName
                    objList("Enum Object Type") = strObjectName
                    ' HostOption is always set to 2 here, whatever option was used when the hosts
                    ' were first chosen.
                    objList("HostOption") = 2
                    objList("ProfileName") = strProfileName
                    objList.Update()
                Next

                ' The recordset is closed with the helper that matches the back end before the
                ' connection itself is closed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(objList, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objList)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Access-only version of the account save, writing to tblAccountsList through ADODB. It takes
    ''' no host argument; each item's server comes from its second column's Tag. On Error Resume
    ''' Next means a failing step is skipped and the method carries on.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        On Error Resume Next
        Dim lngIndex As Short

        Dim objDBConnection As Object = Nothing
        Dim objList As Object = Nothing

        ' The TaskName filter is passed to DeleteTableRows before the connection used for
        ' inserting is opened.
        NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

        objDBConnection = CreateObject("ADODB.Connection")

        If NtfsSecurityReports.ReportHelpers.OpenConnection(objDBConnection, strDBName) Then

            objList = CreateObject("ADODB.Recordset")

            If NtfsSecurityReports.ReportHelpers.OpenRecordSet(objList, "Select * from [tblAccountsList] where 1=2", objDBConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic) Then

                Dim strHostName As String
                For lngIndex = 0 To objListView.Items.Count - 1
                    objList.AddNew()
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then objList("TaskName").Value = strTaskName

                    strHostName = String.Empty
                    ' The host is the Tag of the item's second subitem; CStr of a missing Tag
                    ' gives an empty string, which is written as the server name.
                    strHostName = CStr(objListView.Items(lngIndex).SubItems(1).Tag)

                    ' A leading double backslash is removed, so a Tag of "\\FS01" is stored as
                    ' "FS01"; a host without the prefix is stored unchanged.
                    If Not String.IsNullOrEmpty(strHostName) Then
                        If strHostName.StartsWith("\\") Then strHostName = strHostName.Remove(0, 2)
                    End If

                    objList("ServerName").Value = strHostName
                    objList("Account Name").Value = objListView.Items(lngIndex).Text
                    objList("ReportID").Value = strReportID
                    objList.Update()
                Next lngIndex
                ' Because of On Error Resume Next, an item that fails is skipped and the loop goes
                ' on, so the close calls here still run.
                NtfsSecurityReports.ReportHelpers.CloseRecordset(objList, True)
            End If
            NtfsSecurityReports.ReportHelpers.CloseConnection(objDBConnection)
        End If

    End Sub


End Class
End Namespace
