' Reads the selections saved for a task in the permission manager database: accounts chosen for
' revoke or replace, orphaned SIDs chosen for revoke, and the stored settings of a replace search
' task. Every routine follows the same sequence. It checks ADConnectionManager.BackEndDatabase,
' opens a connection, opens a recordset filtered by task name, walks it to EOF, then closes the
' recordset before the connection using the close helper for that backend. The SQL Server table
' names are the Access names with a PermissionManager prefix. Exceptions are caught and sent to
' WriteToLog, so callers get partial or empty results instead of an error.
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region " Constants "

#End Region

#Region "Variables"

#End Region

#Region "Code meant for Replace Account"

    ' Procedure to get the list of revoked accounts selected.
    Public Sub GetRevokedShareAccount(ByVal strTaskName As String, ByVal strsharename As String, ByRef lstItems As List(Of String))
        'Wipe out the list of items.
        lstItems.Clear()

        ' Late-bound Objects let the same variables hold ADODB COM objects on Access and whatever
        ' the Ex helpers work with on SQL Server; every member call on them is resolved at run
        ' time.
        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing
        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False

        Try
            ' Only the Access branch creates the ADODB connection here; on any other backend cnDB
            ' is handed to OpenDBConnectionEx still set to Nothing.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                ' Any backend other than MSAccess lands here, and the database name comes from
                ' SingleSQLDbName for the permission manager.
                blnRet = OpenDBConnectionEx(cnDB, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            ' A failed open leaves blnRet False, so nothing is read or closed and lstItems stays
            ' empty after the Clear above.
            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    ' Unlike the other revoke readers, this one filters on both the task and the
                    ' server name, so the same task can hold different revoked accounts per
                    ' server.
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblRevokeAccountsList] where [TaskName] = " & Quotes(strTaskName) & "and [ServerName] = " & Quotes(strsharename), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    ' This branch is ElseIf SQLServer while the connection branch was a plain
                    ' Else, so an unknown backend opens a connection, leaves blnOpen False, and
                    ' still reaches the SQL close helper below.
                    blnOpen = mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblRevokeAccountsList] where [TaskName] = " & Quotes(strTaskName) & "and [ServerName] = " & Quotes(strsharename))
                End If
                If (blnOpen) Then
                    ' Rows are appended in recordset order with duplicates kept; the Clear at the
                    ' top means the list holds only this query's rows.
                    While Not rsDB.EOF
                        lstItems.Add(rsDB("Account Name").Value)
                        rsDB.MoveNext()
                    End While
                    ' The recordset is closed before its connection, and the close helper must
                    ' match the backend that opened it.
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            ' Rows already added before a failure stay in lstItems; the caller gets no sign of the
            ' error beyond the log entry.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetRevokedShareAccount")
        End Try

    End Sub

    ' Procedure to get the list of names in revoke.
    Public Function GetSelectedAccountsForRevoke(ByRef strReportName As String) As List(Of String)

        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing

        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False
        ' A fresh list is built on every call, so the caller owns the result and no earlier state
        ' carries over.
        Dim lstItems As List(Of String) = New List(Of String)

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                ' On SQL Server the connection name is built from NTFS_AUDITOR, a dash and the
                ' local computer name, for example NTFS_AUDITOR followed by "-PC1" on a machine
                ' named PC1, rather than from SingleSQLDbName as the share reader does.
                blnRet = OpenDBConnectionEx(cnDB, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
            End If

            ' Because both branches above are explicit, a backend that is neither Access nor SQL
            ' Server leaves blnRet False and the function returns an empty list.
            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    ' Filters on task name only, so accounts from every server stored for this
                    ' task are returned together.
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblRevokeAccountsList] where [TaskName] = " & Quotes(strReportName), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    blnOpen = (mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblRevokeAccountsList] where [TaskName] = " & Quotes(strReportName)))
                End If
                If (blnOpen) Then
                    While Not rsDB.EOF
                        lstItems.Add(rsDB("Account Name").Value)
                        rsDB.MoveNext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAccountsForRevoke")
            ' Clearing on failure means the caller gets either the complete list or an empty one,
            ' never a partial read.
            lstItems.Clear()
        End Try

        Return lstItems

    End Function

    ''' <summary>
    ''' Appends into the caller's list without clearing it, so entries the caller already holds stay
    ''' and take part in the duplicate check below.
    ''' </summary>
    Public Sub GetSelectedOrphanedSIDsforRevoke(ByVal strTaskName As String, ByRef lstOrphanedSIDs As List(Of String))

        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing
        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnRet = OpenDBConnectionEx(cnDB, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    ' The table is opened with an optimistic lock, but this routine only reads
                    ' from it.
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblRevokeSelectedOrphanedSIDs] where [TaskName]=" & Quotes(strTaskName), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpen = mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblRevokeSelectedOrphanedSIDs] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If (blnOpen) Then
                    Dim strSID As String
                    While Not rsDB.Eof
                        ' Null SIDs are skipped. Contains uses ordinary case-sensitive string
                        ' equality, so a SID already in the list, whether from the caller or an
                        ' earlier row, is added only once.
                        If Not IsDBNull(rsDB("SID").value) Then
                            strSID = rsDB("SID").value.ToString
                            If Not lstOrphanedSIDs.Contains(rsDB("SID").value.ToString) Then
                                lstOrphanedSIDs.Add(rsDB("SID").value.ToString)
                            End If
                        End If
                        rsDB.Movenext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            ' SIDs added before a failure remain in lstOrphanedSIDs, and any existing caller
            ' entries are left untouched.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedOrphanedSIDsforRevoke")
        End Try

    End Sub

#End Region

#Region "Session Save API's"

    ' Procedure to get the list of names in replace.
    Public Function GetSelectedAccountsForReplace(ByRef strReportName As String) As List(Of String)

        ' Same flow as GetSelectedAccountsForRevoke but against the replace accounts table; the
        ' result is returned in row order with duplicates kept.
        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing

        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False
        Dim lstItems As List(Of String) = New List(Of String)

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnRet = OpenDBConnectionEx(cnDB, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
            End If

            ' As in the revoke reader, an unknown backend leaves blnRet False and the empty list
            ' is returned.
            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblReplaceAccountsList] where [TaskName] = " & Quotes(strReportName), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    blnOpen = (mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblReplaceAccountsList] where [TaskName] = " & Quotes(strReportName)))
                End If
                If (blnOpen) Then
                    While Not rsDB.EOF
                        lstItems.Add(rsDB("Account Name").Value)
                        rsDB.MoveNext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            ' Logged under the procedure name GetSelectedAccountsForSearch, so log searches for
            ' this failure must use that name. Unlike the revoke reader, the list is not cleared,
            ' so a partial read is returned.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAccountsForSearch")
        End Try

        Return lstItems

    End Function

    ' Procedure to get the list of user names in replace.
    Public Function GetSelectedUserAccountsForReplace(ByRef strReportName As String) As List(Of String)

        ' Reads the replace user accounts table, which is separate from the replace accounts table
        ' read by GetSelectedAccountsForReplace; otherwise the flow and failure handling match it.
        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing

        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False
        Dim lstItems As List(Of String) = New List(Of String)

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnRet = OpenDBConnectionEx(cnDB, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
            End If

            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblReplaceUserAccountsList] where [TaskName] = " & Quotes(strReportName), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    blnOpen = (mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblReplaceUserAccountsList] where [TaskName] = " & Quotes(strReportName)))
                End If
                If (blnOpen) Then
                    While Not rsDB.EOF
                        lstItems.Add(rsDB("Account Name").Value)
                        rsDB.MoveNext()
                    End While
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            ' Logged as GetSelectedUserAccountsForSearch, and rows read before a failure are still
            ' returned.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedUserAccountsForSearch")
        End Try

        Return lstItems

    End Function

    ' Procedure to get report details in replace.
    Public Sub GetReportDetailsforReplace(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, _
            ByRef UserProfileName As String, ByRef ShareProfileName As String, _
            Optional ByRef Description As String = Nothing, _
            Optional ByRef User As Boolean = True, _
            Optional ByRef LocalGroup As Boolean = True, _
            Optional ByRef GlobalGroup As Boolean = True)

        ' All results go back through ByRef parameters. Callers that omit the optional flags get
        ' True for User, LocalGroup and GlobalGroup, and any output is left as passed if no row is
        ' found.
        Dim cnDB As Object = Nothing
        Dim rsDB As Object = Nothing
        Dim blnRet As Boolean = False
        Dim blnOpen As Boolean = False
        ' These hold the raw text of the flag columns until they are turned into Booleans below.
        Dim strType As String = String.Empty
        Dim strUser As String = String.Empty
        Dim strLocalGroup As String = String.Empty
        Dim strGlobalGroup As String = String.Empty

        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                cnDB = CreateObject("ADODB.Connection")
                'Open connection to database.
                blnRet = OpenConnection(cnDB, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnRet = OpenDBConnectionEx(cnDB, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If (blnRet) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rsDB = CreateObject("ADODB.Recordset")
                    blnOpen = OpenRecordSet(rsDB, "Select * from [tblReplaceSearchReports] where [TaskName]=" & Quotes(ReportName), cnDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpen = mGlob.OpenRecordsetEx(cnDB, rsDB, "Select * from [PermissionManagertblReplaceSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If

                ' With no matching row the recordset is at EOF, so no field is read and the
                ' outputs stay as the caller passed them.
                If (blnOpen) Then
                    Err.Clear()
                    ' Only the first matching row is used; any further rows for the same task name
                    ' are ignored.
                    If (Err.Number = 0) AndAlso Not rsDB.EOF Then
                        ' ToString on a null field yields an empty string, so a missing
                        ' Description or profile name comes back as "" rather than Nothing.
                        Description = rsDB("Description").value.ToString
                        strType = rsDB("Type").value.ToString
                        UserProfileName = rsDB("UserProfile").value.ToString
                        ShareProfileName = rsDB("ShareProfile").value.ToString
                        strUser = rsDB("User").value.ToString
                        strLocalGroup = rsDB("LocalGroup").value.ToString
                        strGlobalGroup = rsDB("GlobalGroup").value.ToString
                        ' A flag is True only when the column text is exactly "Y". A "y", "N", or
                        ' null column, whose text becomes empty, gives False, so a stored "y" in
                        ' User makes User False.
                        blnIsAllUsers = IIf(strType = "Y", True, False)
                        User = IIf(strUser = "Y", True, False)
                        LocalGroup = IIf(strLocalGroup = "Y", True, False)
                        GlobalGroup = IIf(strGlobalGroup = "Y", True, False)
                    End If
                    ' The recordset is closed on both the found and not-found paths before the
                    ' connection is closed.
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rsDB)
                    Else
                        CloseRecordsetEx(rsDB)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(cnDB)
                Else
                    CloseDBConnectionEx(cnDB)
                End If
            End If
        Catch ex As Exception
            ' Logged as GetReportDetails. Outputs assigned before the failure keep their new
            ' values while later ones keep the caller's, so a partial record can reach the caller.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetails")
        End Try

    End Sub


#End Region

End Module
End Namespace
