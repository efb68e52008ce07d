' Reads a scheduled revoke task's stored settings from the back-end database into variables the
' caller supplies: the shared folders to process, the revoke option strings, the accounts and the
' permissions. Each of the four methods opens its own connection, chosen by the global
' BackEndDatabase setting, runs one query filtered by task name, copies the rows into its ByRef
' arguments and closes everything in Finally. For an Access back end that connection is a Jet OLE
' DB file at DBPath; otherwise OpenDBConnectionEx sets it up. The methods share nothing except
' those arguments, so they can run in any order. The folder and option readers rethrow after
' logging, while the account and permission readers only log.
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.AccessControl
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Security.Principal
Imports Pelvera.ReportServices

Namespace NTFSManagerSchedule
Partial Class frmManagerExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds one folder path per matching row to strSharedFoldersList and never clears the list
    ''' first, so entries the caller already put in stay there. Each row overwrites the two flags,
    ''' so the last row read decides them. For example, rows (A, True, False) then (B, False, True)
    ''' give the list A, B, with subfolders False and files True. With no rows, the list and both
    ''' flags stay as the caller passed them.
    ''' </summary>
    Private Sub zeScheduleManageSharedFoldersList(ByVal scheduleName As String, ByVal scheduleTaskName As String, ByVal DBPath As String, ByRef strSharedFoldersList As List(Of String), ByRef blnIncludeSubFolders As Boolean, ByRef blnIncludeFiles As Boolean, ByVal vyNTFSBackEnd As String)
        Dim objConn = Nothing
        Dim objRecset = Nothing
        Dim intRSCounter As Int16
        Try
            ' Access back ends are opened directly through late-bound ADO using the Jet provider
            ' and the file path. Any other back end leaves connection setup to OpenDBConnectionEx,
            ' which receives objConn by reference and fills it.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            Else
                OpenDBConnectionEx(objConn, DBPath)
            End If

            Dim status As Boolean
            status = False

            ' State is nonzero only when the connection opened. If it did not open, the method
            ' returns without touching its outputs and without raising an error.
            If objConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecset = CreateObject("ADODB.Recordset")
                    objRecset.CursorLocation = 3 'adUseClient
                    ' Cursor type 0 and lock type 1 open a forward-only, read-only recordset,
                    ' which is enough for the single pass below. The task name goes through Quotes
                    ' before it is joined into the SQL text.
                    objRecset.Open("Select [Folder Path],[Include subfolders],[Include Files] from [tblRevokeManagerSharedFoldersList] where [TaskName] = " & Quotes(scheduleTaskName), objConn, 0, 1)
                Else
                    ' On the server back end, the table reference is built from GetSQLTablesName,
                    ' then the prefix passed in vyNTFSBackEnd, then the table name, all inside one
                    ' pair of brackets.
                    Call OpenRecordsetEx_WithLocation(objConn, objRecset, "Select [Folder Path],[Include subfolders],[Include Files] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & vyNTFSBackEnd & "tblRevokeManagerSharedFoldersList] where [TaskName] = " & Quotes(scheduleTaskName), CursorLocationEnum.adUseClient)
                End If
                If objRecset.State Then
                    intRSCounter = -1
                    While Not (objRecset.EOF)
                        intRSCounter = intRSCounter + 1
                        ' Every row adds a new entry, so a folder path stored twice for the task
                        ' appears twice in the list.
                        strSharedFoldersList.Add(objRecset("Folder Path").Value.ToString())
                        ' IIf returns an Object, which is narrowed back to Boolean on assignment.
                        ' Any field value that does not compare equal to True sets the flag to
                        ' False.
                        blnIncludeSubFolders = IIf(objRecset("Include subFolders").Value = True, True, False)
                        blnIncludeFiles = IIf(objRecset("Include Files").Value = True, True, False)
                        objRecset.MoveNext()
                    End While
                    objRecset.Close()
                End If
                objConn.Close()
            End If
        Catch ex As Exception
            ' The error is logged and passed on to the caller. The list may be partly filled, and
            ' the flags keep whatever they held before the failure.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareSharedFoldersforRevoke", Nothing)
            Throw
        Finally
            ' On the normal path both objects are already closed, so the State checks stop Finally
            ' from closing them a second time. The checks matter when an exception left the
            ' recordset or connection open.
            If objRecset IsNot Nothing AndAlso objRecset.State Then objRecset.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRecset = Nothing
            objConn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills nine option strings for the task from tblRevokeManageroptions. Every row overwrites
    ''' all nine, so if the task has several rows the last one read wins. With no rows, each ByRef
    ''' string keeps its incoming value. Values are copied as text through ToString, so callers work
    ''' with strings rather than Booleans.
    ''' </summary>
    Private Sub zeScheduleManageRevokeOptions(ByVal scheduleName As String, ByVal scheduleTaskName As String, ByVal DBPath As String, ByRef strRevokeAllAccount As String, ByRef strRevokeSelectedAccount As String, ByRef strRevokeAllAccountsoption As String, ByRef strRevokeSelectedAccountsoption As String, ByRef strRevokeAllpermissions As String, ByRef strRevokeSelectedpermissions As String, ByRef strExactPermissionMode As String, ByRef strRevokeOrphanedAccount As String, ByVal vyNTFSbackend As String, ByRef strreplacepermissions As String)
        Dim objConn = Nothing
        Dim objRecset = Nothing
        Dim intRSCounter As Int16
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            Else
                Call OpenDBConnectionEx(objConn, DBPath)
            End If

            Dim status As Boolean
            status = False

            If objConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecset = CreateObject("ADODB.Recordset")
                    objRecset.CursorLocation = 3 'adUseClient
                    objRecset.Open("Select [RevokeAllAccount],[RevokeSelectedAccount],[RevokeAllAccountsoption],[RevokeSelectedAccountsoption],[RevokeAllPermissions],[RevokeSelectedPermissions],[ExactPermissionMode],[RevokeOrphanedAccount],[ReplacePermissions] from [tblRevokeManageroptions] where [TaskName] = " & Quotes(scheduleTaskName), objConn, 0, 1)
                Else
                    Call OpenRecordsetEx_WithLocation(objConn, objRecset, "Select [RevokeAllAccount],[RevokeSelectedAccount],[RevokeAllAccountsoption],[RevokeSelectedAccountsoption],[RevokeAllpermissions],[RevokeSelectedpermissions],[ExactPermissionMode],[RevokeOrphanedAccount],[ReplacePermissions] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & vyNTFSbackend & "tblRevokeManageroptions] where [TaskName] = " & Quotes(scheduleTaskName), CursorLocationEnum.adUseClient)
                End If
                If objRecset.State Then
                    intRSCounter = -1
                    While Not (objRecset.EOF)
                        intRSCounter = intRSCounter + 1
                        strRevokeAllAccount = objRecset("RevokeAllAccount").Value.ToString()
                        strRevokeSelectedAccount = objRecset("RevokeSelectedAccount").Value.ToString()
                        strRevokeAllAccountsoption = objRecset("RevokeAllAccountsoption").Value.ToString()
                        strRevokeSelectedAccountsoption = objRecset("RevokeSelectedAccountsoption").Value.ToString()
                        strRevokeAllpermissions = objRecset("RevokeAllpermissions").Value.ToString()
                        strRevokeSelectedpermissions = objRecset("RevokeSelectedpermissions").Value.ToString()
                        strExactPermissionMode = objRecset("ExactPermissionMode").Value.ToString()
                        strRevokeOrphanedAccount = objRecset("RevokeOrphanedAccount").Value.ToString()
                        strreplacepermissions = objRecset("ReplacePermissions").Value.ToString()
                        objRecset.MoveNext()
                    End While
                    objRecset.Close()
                End If
                objConn.Close()
            End If
        Catch ex As Exception
            ' Like the folder reader, this logs and rethrows. A failure partway through a row can
            ' leave some option strings updated and others still holding their incoming values.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareRevokeoptionsforRevoke", Nothing)
            Throw
        Finally
            If objRecset IsNot Nothing AndAlso objRecset.State Then objRecset.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRecset = Nothing
            objConn = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds each Account Name for the task to strRevokeAccountsList in the order the recordset
    ''' returns them. It does not clear the list first or remove duplicates.
    ''' </summary>
    Private Sub zeScheduleManageRevokeAccounts(ByVal scheduleName As String, ByVal scheduleTaskName As String, ByVal DBPath As String, ByRef strRevokeAccountsList As List(Of String), ByVal NTFSvybackend As String)
        Dim objConn = Nothing
        Dim objRecset = Nothing
        Dim intRSCounter As Int16
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            Else
                Call OpenDBConnectionEx(objConn, DBPath)
            End If

            Dim status As Boolean
            status = False

            If objConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecset = CreateObject("ADODB.Recordset")
                    objRecset.CursorLocation = 3 'adUseClient
                    objRecset.Open("Select [Account Name] from [tblRevokeManagerAccountsList] where [TaskName] = " & Quotes(scheduleTaskName), objConn, 0, 1)
                Else
                    Call OpenRecordsetEx_WithLocation(objConn, objRecset, "Select [Account Name] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & NTFSvybackend & "tblRevokeManagerAccountsList] where [TaskName] = " & Quotes(scheduleTaskName), CursorLocationEnum.adUseClient)
                End If
                If objRecset.State Then
                    intRSCounter = -1
                    While Not (objRecset.EOF)
                        intRSCounter = intRSCounter + 1
                        strRevokeAccountsList.Add(objRecset("Account Name").Value.ToString())
                        objRecset.MoveNext()
                    End While
                    objRecset.Close()
                End If
                objConn.Close()
            End If
        Catch ex As Exception
            ' Unlike the two readers above, this one does not rethrow. A read error is only
            ' logged, and the caller goes on with whatever accounts were added before the failure,
            ' which may be none.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareAccountsListforRevoke", Nothing)
        Finally
            If objRecset IsNot Nothing AndAlso objRecset.State Then objRecset.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            objRecset = Nothing
            objConn = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds each Permissions value for the task to strPermissionsList, one entry per row.
    ''' Connection handling and the add-without-clearing behaviour are the same as in the account
    ''' reader.
    ''' </summary>
    Private Sub zeScheduleManagePermissionsList(ByVal scheduleName As String, ByVal scheduleTaskName As String, ByVal DBPath As String, ByRef strPermissionsList As List(Of String), ByVal NTFSvybackend As String)
        Dim objConn = Nothing
        Dim objRecset = Nothing
        Dim intRSCounter As Int16
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            Else
                Call OpenDBConnectionEx(objConn, DBPath)
            End If

            Dim status As Boolean
            status = False

            If objConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecset = CreateObject("ADODB.Recordset")
                    objRecset.CursorLocation = 3 'adUseClient
                    objRecset.Open("Select [Permissions] from [tblRevokeManagerPermissions] where [TaskName] = " & Quotes(scheduleTaskName), objConn, 0, 1)
                Else
                    Call OpenRecordsetEx_WithLocation(objConn, objRecset, "Select [Permissions] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & NTFSvybackend & "tblRevokeManagerPermissions] where [TaskName] = " & Quotes(scheduleTaskName), CursorLocationEnum.adUseClient)
                End If
                If objRecset.State Then
                    intRSCounter = -1
                    While Not (objRecset.EOF)
                        intRSCounter = intRSCounter + 1
                        strPermissionsList.Add(objRecset("Permissions").Value.ToString())
                        objRecset.MoveNext()
                    End While
                    objRecset.Close()
                End If
                objConn.Close()
            End If
        Catch ex As Exception
            ' Errors are logged under the permissions-list label and swallowed, so an empty list
            ' can mean either that no permissions are stored or that the read failed.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PreparePermissionsListforRevoke", Nothing)
        Finally
            If objRecset IsNot Nothing AndAlso objRecset.State Then objRecset.Close()
            If objConn IsNot Nothing AndAlso objConn.State Then objConn.Close()
            ' Setting the late-bound references to Nothing after closing drops this method's
            ' references to the COM objects before it returns.
            objRecset = Nothing
            objConn = Nothing
        End Try
    End Sub
End Class
End Namespace
