' Copies the saved settings of folder-permission report tasks from the current database into a
' backup database, table by table, over two ADODB connections. The routine first deletes the
' affected rows in the backup, then reads each source table in one forward-only pass and writes
' its rows back, either through built SQL INSERT statements or through an empty updatable
' recordset with AddNew and Update. The report options and hosts tables are copied on every call,
' while the accounts, shared folders and specific levels tables are copied only when their flags
' are set. An error at any step is logged, and control then falls through to a shared cleanup
' block that closes recordsets and connections.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.mConnection
Imports NTFSSecurityManagementSuiteCommon.mRecordSet
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Collection

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Function to Move Objecttype task SettingsInfotable items"

    ''' <summary>
    ''' Type selects the mode. With "Temp", only source rows whose TaskName matches are read, and
    ''' each backup table is emptied completely first. With any other value, every source row is
    ''' read and only the backup rows of TaskName are deleted. For example, TaskName "Weekly" with
    ''' Type "Temp" leaves the backup holding just Weekly's rows, while another Type keeps other
    ''' tasks' rows and stamps all copied source rows as Weekly. The three flags switch on the
    ''' accounts, shared folders and specific levels copies; the options and hosts copies have no
    ''' flag.
    ''' </summary>
    Private Sub MoveSettingsInfoOfPermissionsReportForTask(ByRef Type As String, ByRef CurrentDBName As String, ByRef BackupDbName As String, Optional TaskName As String = "", Optional blnTafleFstReports As Boolean = False, Optional blnTblFld_Shrd As Boolean = False, Optional bltTafleFIdPerSmry As Boolean = False)
        ' Any runtime error from here on jumps to ErrorHandler, which logs it and resumes at
        ' CloseConnections. Deletes and inserts already executed on the backup stay in place,
        ' since no transaction wraps them.
        On Error GoTo ErrorHandler:
        Dim cnBackup As Object
        Dim cnCurrent As Object
        Dim rsSource As Object
        Dim rsDestination As Object
        Dim strQuery As String
        Dim strSFQuery As String
        Dim strHostsQuery As String
        Dim strWSettingsQuery As String
        Dim strWLogonHistorySettings As String
        Dim blnIsShareServer As Boolean
        Dim strParentTable As String = ""
        Dim strChildTable As String = ""
        Dim strTable_Hosts As String = ""
        Dim strReportoptionsTable As String = ""
        Dim strSpecificLevels As String = ""
        ' Starting every handle at Nothing lets the cleanup block tell which objects were actually
        ' created if an error strikes early.
        cnBackup = Nothing
        cnCurrent = Nothing
        rsSource = Nothing
        rsDestination = Nothing

        ' rsSource is reused for each table in turn, so each copy has to close it before the next
        ' OpenRecordSet call, because ADO will not reopen an open recordset.
        cnCurrent = CreateObject("ADODB.Connection")
        cnBackup = CreateObject("ADODB.Connection")
        rsSource = CreateObject("ADODB.Recordset")
        ' The backup is opened only after the current database opens. If either open fails, the
        ' whole copy is skipped and nothing further happens in this routine.
        If OpenConnection(cnCurrent, CurrentDBName) Then
            If OpenConnection(cnBackup, BackupDbName) Then
                ' The same table names are used on both databases, so the backup must have
                ' matching columns for the column lists below.
                strParentTable = "tblAccountsList"
                strChildTable = "tblSharedFoldersList"
                strTable_Hosts = "tblHostsListForObjectEnum"
                strReportoptionsTable = "tblFolderPermReportLevelOptions"
                strSpecificLevels = "tblFolderPermSpecificLevels"
                ' In Temp mode the source queries are filtered to this task, and the backup tables
                ' are wiped in full.
                If Type = "Temp" Then
                    strQuery = "Select * from " & strParentTable & " Where [TaskName] = " & Quotes(TaskName)
                    strSFQuery = "Select * from " & strChildTable & " Where [TaskName] = " & Quotes(TaskName)
                    strHostsQuery = "Select * from " & strTable_Hosts & " Where [TaskName] = " & Quotes(TaskName)
                    strWSettingsQuery = "SELECT * FROM " & strReportoptionsTable & " WHERE [TaskName] = " & Quotes(TaskName)
                    strWLogonHistorySettings = "SELECT * FROM " & strSpecificLevels & " WHERE [TaskName] = " & Quotes(TaskName)
                    ' Deleting before inserting keeps a rerun from duplicating rows. All five
                    ' tables are deleted regardless of the copy flags, so a table whose flag is
                    ' False ends up empty in the backup.
                    cnBackup.Execute("Delete from " & strParentTable, , adExecuteNoRecords)
                    cnBackup.Execute("Delete from " & strChildTable, , adExecuteNoRecords)
                    cnBackup.Execute("Delete from " & strTable_Hosts, , adExecuteNoRecords)
                    cnBackup.Execute("DELETE FROM " & strReportoptionsTable, , adExecuteNoRecords)
                    cnBackup.Execute("DELETE FROM " & strSpecificLevels, , adExecuteNoRecords)
                Else
                    ' In other modes every source row is read, whatever its TaskName, and only the
                    ' backup rows belonging to TaskName are removed, so other tasks already in the
                    ' backup are kept.
                    strQuery = "Select * from " & strParentTable
                    strSFQuery = "Select * from " & strChildTable
                    strHostsQuery = "Select * from " & strTable_Hosts
                    strWSettingsQuery = "SELECT * FROM " & strReportoptionsTable
                    strWLogonHistorySettings = "SELECT * FROM " & strSpecificLevels
                    ' These deletes also ignore the copy flags: an unflagged table loses this
                    ' task's backup rows without receiving replacements.
                    cnBackup.Execute("Delete from " & strParentTable & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cnBackup.Execute("Delete from " & strChildTable & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cnBackup.Execute("Delete from " & strTable_Hosts & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cnBackup.Execute("DELETE FROM " & strReportoptionsTable & " WHERE [TaskName] = " & Quotes(TaskName), , adExecuteNoRecords)
                    cnBackup.Execute("DELETE FROM " & strSpecificLevels & " WHERE [TaskName] = " & Quotes(TaskName), , adExecuteNoRecords)
                End If

                ' Report options are always copied. A forward-only, read-only source is enough for
                ' the single pass from the EOF check to MoveNext.
                If OpenRecordSet(rsSource, strWSettingsQuery, cnCurrent, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rsSource.EOF
                        ' With a non-empty TaskName, the row is stamped with TaskName in place of
                        ' whatever task it had in the source. Otherwise the TaskName column is
                        ' omitted and left to the backup table's default.
                        If Not ISEmpty(TaskName) Then
                            ' Calling .ToString on CanHighlight through CustomFields turns a
                            ' DBNull into an empty string before Quotes sees it. The remaining
                            ' columns pass their raw values, DBNull included.
                            cnBackup.Execute("Insert into " & strReportoptionsTable & "([TaskName],[ReportID],[Hide Identical Permissions],[Include Membership],[Include SID],[CanValidate],[SkipCollection],[ValdSMTPServer],[ValdMailBody],[ValdMailSubject],[ValdFromAddress],[ValdToAddress],[CanHighlight],[ErrorDetails],[PermissionDetails],[AccountDetails],[IncludeErrors],[ExcludeInheritance],[FilterConditions],[CustomFields],[Include Member],[Unknown],[Disabled],[Expired],[Include Files]) values(" & Quotes(TaskName) & "," & Quotes(rsSource("ReportID").value) & "," & Quotes(rsSource("Hide Identical Permissions").value) & "," & Quotes(rsSource("Include Membership").value) & "," & Quotes(rsSource("Include SID").value) & "," & Quotes(rsSource("CanValidate").value) & "," & Quotes(rsSource("SkipCollection").value) & "," & Quotes(rsSource("ValdSMTPServer").value) & "," & Quotes(rsSource("ValdMailBody").value) & "," & Quotes(rsSource("ValdMailSubject").value) & "," & Quotes(rsSource("ValdFromAddress").value) & "," & Quotes(rsSource("ValdToAddress").value) & "," & Quotes(rsSource("CanHighlight").value.ToString) & "," & Quotes(rsSource("ErrorDetails").value.ToString) & "," & Quotes(rsSource("PermissionDetails").value.ToString) & "," & Quotes(rsSource("AccountDetails").value.ToString) & "," & Quotes(rsSource("IncludeErrors").value.ToString) & "," & Quotes(rsSource("ExcludeInheritance").value.ToString) & "," & Quotes(rsSource("FilterConditions").value.ToString) & "," & Quotes(rsSource("CustomFields").value.ToString) & "," & Quotes(rsSource("Include Member").value) & "," & Quotes(rsSource("Unknown").value) & "," & Quotes(rsSource("Disabled").value) & "," & Quotes(rsSource("Expired").value) & "," & Quotes(rsSource("Include Files").value) & ")")
                        Else
                            ' Here only IncludeErrors through CustomFields go through ToString. A
                            ' DBNull in CanHighlight, ErrorDetails, PermissionDetails or
                            ' AccountDetails therefore reaches Quotes unchanged, unlike the branch
                            ' above.
                            cnBackup.Execute("Insert into " & strReportoptionsTable & "([ReportID],[Hide Identical Permissions],[Include Membership],[Include SID],[CanValidate],[SkipCollection],[ValdSMTPServer],[ValdMailBody],[ValdMailSubject],[ValdFromAddress],[ValdToAddress],[CanHighlight],[ErrorDetails],[PermissionDetails],[AccountDetails],[IncludeErrors],[ExcludeInheritance],[FilterConditions],[CustomFields],[Include Member],[Unknown],[Disabled],[Expired],[Include Files]) values(" & Quotes(rsSource("ReportID").value) & "," & Quotes(rsSource("Hide Identical Permissions").value) & "," & Quotes(rsSource("Include Membership").value) & "," & Quotes(rsSource("Include SID").value) & "," & Quotes(rsSource("CanValidate").value) & "," & Quotes(rsSource("SkipCollection").value) & "," & Quotes(rsSource("ValdSMTPServer").value) & "," & Quotes(rsSource("ValdMailBody").value) & "," & Quotes(rsSource("ValdMailSubject").value) & "," & Quotes(rsSource("ValdFromAddress").value) & "," & Quotes(rsSource("ValdToAddress").value) & "," & Quotes(rsSource("CanHighlight").value) & "," & Quotes(rsSource("ErrorDetails").value) & "," & Quotes(rsSource("PermissionDetails").value) & "," & Quotes(rsSource("AccountDetails").value) & "," & Quotes(rsSource("IncludeErrors").value.ToString) & "," & Quotes(rsSource("ExcludeInheritance").value.ToString) & "," & Quotes(rsSource("FilterConditions").value.ToString) & "," & Quotes(rsSource("CustomFields").value.ToString) & "," & Quotes(rsSource("Include Member").value) & "," & Quotes(rsSource("Unknown").value) & "," & Quotes(rsSource("Disabled").value) & "," & Quotes(rsSource("Expired").value) & "," & Quotes(rsSource("Include Files").value) & ")")
                        End If
                        ' Without MoveNext, EOF is never reached and the same row would be
                        ' inserted endlessly.
                        rsSource.MoveNext()
                    End While
                    ' The recordset is closed rather than discarded, so the same object can be
                    ' opened again on the next table.
                    rsSource.Close()
                End If

                ' Accounts use strQuery, which was filtered or left unfiltered above according to
                ' the mode.
                If blnTafleFstReports Then
                    If OpenRecordSet(rsSource, strQuery, cnCurrent, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                        While Not rsSource.EOF
                            Dim strServ As String = String.Empty
                            ' A DBNull cannot be assigned to a String, so a null ServerName
                            ' becomes Nothing before Quotes. Any other value is converted to
                            ' String by the assignment.
                            If Not IsDBNull(rsSource("ServerName").value) Then
                                strServ = rsSource("ServerName").value
                            Else
                                strServ = Nothing
                            End If
                            If Not ISEmpty(TaskName) Then
                                ' Only ReportID, ServerName and Account Name are carried over. Any
                                ' other columns of the accounts table take their defaults in the
                                ' backup.
                                cnBackup.Execute("Insert into " & strParentTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(TaskName) & "," & Quotes(rsSource("ReportID").value) & "," & Quotes(strServ) & "," & Quotes(rsSource("Account Name").value) & ")")
                            Else
                                cnBackup.Execute("Insert into " & strParentTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rsSource("ReportID").value) & "," & Quotes(strServ) & "," & Quotes(rsSource("Account Name").value) & ")")
                            End If
                            rsSource.MoveNext()
                        End While
                        rsSource.Close()
                    End If
                End If
                ' Shared folders are written through an updatable recordset rather than built SQL,
                ' so values go straight into fields and need no quoting.
                If blnTblFld_Shrd Then
                    rsDestination = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rsSource, strSFQuery, cnCurrent, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                        ' WHERE 1=2 matches no rows. It yields an empty recordset that still has
                        ' the table's fields, which AddNew and Update then use to append rows to
                        ' the backup.
                        If OpenRecordSet(rsDestination, "SELECT * FROM " & strChildTable & " WHERE 1=2", cnBackup, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                            While Not rsSource.EOF
                                rsDestination.AddNew()
                                If Not ISEmpty(TaskName) Then
                                    ' Fields are filled between AddNew and Update, and Update
                                    ' writes the row. If Update fails, control jumps to the error
                                    ' handler, and the rows written earlier remain saved.
                                    rsDestination("TaskName").Value = TaskName
                                    rsDestination("ReportID").Value = rsSource("ReportID").Value
                                    rsDestination("ServerName").Value = rsSource("ServerName").Value
                                    rsDestination("Folder Path").Value = rsSource("Folder Path").Value
                                    rsDestination("Folder Level").Value = rsSource("Folder Level").Value
                                    rsDestination("Include subFolders").Value = rsSource("Include subFolders").Value
                                    rsDestination("DomainName").Value = rsSource("DomainName").Value
                                    ' The DBNull checks come first so AndAlso stops before a null
                                    ' is compared. For example, ServerName "FS01" with Folder Path
                                    ' "FS01" sets blnIsShareServer, while Folder Path
                                    ' "\\FS01\Data" does not.
                                    If Not IsDBNull(rsDestination("ServerName").Value) AndAlso Not IsDBNull(rsDestination("Folder Path").Value) AndAlso rsDestination("ServerName").Value = rsDestination("Folder Path").Value Then blnIsShareServer = True
                                    rsDestination("IsEnumerateShare").Value = rsSource("IsEnumerateShare").Value
                                    rsDestination.Update()
                                Else
                                    ' This is the same field copy without TaskName, which is left
                                    ' to the backup table's default.
                                    rsDestination("ReportID").Value = rsSource("ReportID").Value
                                    rsDestination("ServerName").Value = rsSource("ServerName").Value
                                    rsDestination("Folder Path").Value = rsSource("Folder Path").Value
                                    rsDestination("Folder Level").Value = rsSource("Folder Level").Value
                                    rsDestination("Include subFolders").Value = rsSource("Include subFolders").Value
                                    rsDestination("DomainName").Value = rsSource("DomainName").Value
                                    If Not IsDBNull(rsDestination("ServerName").Value) AndAlso Not IsDBNull(rsDestination("Folder Path").Value) AndAlso rsDestination("ServerName").Value = rsDestination("Folder Path").Value Then blnIsShareServer = True
                                    rsDestination("IsEnumerateShare").Value = rsSource("IsEnumerateShare").Value
                                    rsDestination.Update()
                                End If
                                rsSource.MoveNext()
                            End While
                            ' The destination is handed to CloseRecordset only after every row has
                            ' been written by its own Update.
                            CloseRecordset(rsDestination, True)
                        End If
                        ' rsSource is closed even when the destination could not be opened, which
                        ' keeps it reusable for the hosts copy.
                        rsSource.Close()
                    End If
                End If
                ' Hosts are always copied, with three column sets. Without a ProfileName, only
                ' host, report and object type are written. With a ProfileName, HostOption is
                ' included only when it is non-null, so a null HostOption is left to the backup
                ' default.
                If OpenRecordSet(rsSource, strHostsQuery, cnCurrent, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rsSource.EOF
                        If Not ISEmpty(TaskName) Then
                            If IsDBNull(rsSource("ProfileName").value) Then
                                cnBackup.Execute("Insert into " & strTable_Hosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(TaskName) & "," & Quotes(rsSource("Host Name").value) & "," & Quotes(rsSource("Report Name").value) & "," & Quotes(rsSource("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rsSource("HostOption").value) Then
                                    ' In the task branch every value goes through ToString, so
                                    ' DBNull values become empty strings. The branch without a
                                    ' task name passes most of them raw.
                                    cnBackup.Execute("Insert into " & strTable_Hosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rsSource("Host Name").value.ToString) & "," & Quotes(rsSource("Report Name").value.ToString) & "," & Quotes(rsSource("Enum Object Type").value.ToString) & "," & Quotes(rsSource("HostOption").value.ToString) & "," & Quotes(rsSource("ProfileName").value.ToString) & ")")
                                Else
                                    cnBackup.Execute("Insert into " & strTable_Hosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rsSource("Host Name").value.ToString) & "," & Quotes(rsSource("Report Name").value.ToString) & "," & Quotes(rsSource("Enum Object Type").value.ToString) & "," & Quotes(rsSource("ProfileName").value.ToString) & ")")
                                End If
                            End If
                        Else
                            If IsDBNull(rsSource("ProfileName").value) Then
                                cnBackup.Execute("Insert into " & strTable_Hosts & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rsSource("Host Name").value) & "," & Quotes(rsSource("Report Name").value) & "," & Quotes(rsSource("Enum Object Type").value) & ")")

                            Else
                                If Not IsDBNull(rsSource("HostOption").value) Then
                                    cnBackup.Execute("Insert into " & strTable_Hosts & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rsSource("Host Name").value) & "," & Quotes(rsSource("Report Name").value) & "," & Quotes(rsSource("Enum Object Type").value) & "," & Quotes(rsSource("HostOption").value.ToString) & "," & Quotes(rsSource("ProfileName").value) & ")")
                                Else
                                    cnBackup.Execute("Insert into " & strTable_Hosts & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rsSource("Host Name").value) & "," & Quotes(rsSource("Report Name").value) & "," & Quotes(rsSource("Enum Object Type").value) & "," & Quotes(rsSource("ProfileName").value) & ")")
                                End If
                            End If
                        End If
                        rsSource.MoveNext()
                    End While
                    ' Here rsSource goes to CloseRecordset instead of Close, which is why the
                    ' specific levels copy creates a new Recordset before opening one again.
                    CloseRecordset(rsSource, True)
                End If
                ' Specific level settings use the same empty-recordset AddNew approach as the
                ' shared folders, and run only when bltTafleFIdPerSmry is set.
                If bltTafleFIdPerSmry Then
                    rsDestination = CreateObject("ADODB.Recordset")
                    rsSource = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rsSource, strWLogonHistorySettings, cnCurrent, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                        If OpenRecordSet(rsDestination, "SELECT * FROM " & strSpecificLevels & " WHERE 1=2", cnBackup, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                            While Not rsSource.EOF
                                rsDestination.AddNew()
                                ' Both branches copy the same eight fields. Only the task branch
                                ' also writes TaskName, replacing the source value.
                                If Not ISEmpty(TaskName) Then
                                    rsDestination("TaskName").Value = TaskName
                                    rsDestination("Folder Path").Value = rsSource("Folder Path").Value
                                    rsDestination("ReportID").Value = rsSource("ReportID").Value
                                    rsDestination("Include Upto").Value = rsSource("Include Upto").Value
                                    rsDestination("Include OnlyOn").Value = rsSource("Include OnlyOn").Value
                                    rsDestination("Include After").Value = rsSource("Include After").Value
                                    rsDestination("Include LeafNodes").Value = rsSource("Include LeafNodes").Value
                                    rsDestination("Sub-Folder Levels").Value = rsSource("Sub-Folder Levels").Value
                                    rsDestination("Suffix Value").Value = rsSource("Suffix Value").Value
                                    rsDestination.Update()
                                Else
                                    rsDestination("ReportID").Value = rsSource("ReportID").Value
                                    rsDestination("Folder Path").Value = rsSource("Folder Path").Value
                                    rsDestination("Include Upto").Value = rsSource("Include Upto").Value
                                    rsDestination("Include OnlyOn").Value = rsSource("Include OnlyOn").Value
                                    rsDestination("Include After").Value = rsSource("Include After").Value
                                    rsDestination("Include LeafNodes").Value = rsSource("Include LeafNodes").Value
                                    rsDestination("Sub-Folder Levels").Value = rsSource("Sub-Folder Levels").Value
                                    rsDestination("Suffix Value").Value = rsSource("Suffix Value").Value
                                    rsDestination.Update()
                                End If
                                rsSource.MoveNext()
                            End While
                            CloseRecordset(rsDestination, True)
                        End If
                        rsSource.Close()

                    End If
                End If
                ' On the normal path the connections close in reverse order of opening. The block
                ' below then closes any handle still referenced, which also covers the error path.
                CloseConnection(cnBackup)
            End If
            CloseConnection(cnCurrent)
        End If
' This block is reached after a normal run and through Resume from ErrorHandler. Each object is
' checked against Nothing so that only created objects go to the close helpers.
CloseConnections:
        If rsSource IsNot Nothing Then
            CloseRecordset(rsSource, True)
        End If
        If rsDestination IsNot Nothing Then
            CloseRecordset(rsDestination, True)
        End If
        If cnCurrent IsNot Nothing Then
            CloseConnection(cnCurrent)
        End If
        If cnBackup IsNot Nothing Then
            CloseConnection(cnBackup)
        End If
        Exit Sub
ErrorHandler:
        ' The error number and description are logged under the mGlob label and this routine's
        ' name. Resume then clears the error and continues in cleanup, so the caller is never told
        ' that the copy failed.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsReportForTask")
        Resume CloseConnections
    End Sub

#End Region

End Module
End Namespace
