' Copies a manager task's settings from one database into another, all inside a single transaction
' on the target. The source connection is only read. In the target, the old rows are first removed
' from seven settings tables, then the source rows are copied in table by table, each stamped with
' the task name when one is given. The mode decides which side is filtered by task name: the
' source query or the target delete. Any error rolls the target back, and one shared cleanup block
' closes every recordset and connection on both the success and the error path.
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Reads from the database at iConnPath and writes into the one at iTaskConnPath. The target
    ''' changes only when both OpenConnection calls return True; otherwise control reaches the
    ''' cleanup without touching any table.
    ''' </summary>
    Private Sub MoveSettingsInfoForManagerTask(ByRef iMode As String, ByRef iConnPath As String, ByRef iTaskConnPath As String, Optional ByVal iTaskName As String = "", Optional ByVal isModifyTask As Boolean = False, Optional ByVal isManagerTask As Boolean = False)
        ' Any runtime error jumps to Errhand, which logs it, rolls back what was already deleted or
        ' inserted in the target and then resumes at the shared cleanup.
        On Error GoTo Errhand

        'Variables Declaration
        Dim rs, rs1 As Object
        Dim conn, ConnTask As Object
        ' Tracks whether ConnTask holds an open transaction, so Errhand rolls back only after
        ' BeginTrans ran and before CommitTrans finished.
        Dim inTrans As Boolean = False

        ' Set to Nothing before anything is created, so the cleanup block can tell from an Is
        ' Nothing test which objects exist when an error happens early.
        conn = Nothing
        ConnTask = Nothing
        rs = Nothing
        rs1 = Nothing

        conn = CreateObject("ADODB.Connection")
        ConnTask = CreateObject("ADODB.Connection")
        rs = CreateObject("ADODB.Recordset")

        Dim strsql As String

        If OpenConnection(conn, iConnPath) Then
            If OpenConnection(ConnTask, iTaskConnPath) Then
                ' Every delete and insert on the target belongs to this one transaction, so a
                ' failure part way through leaves the target as it was before the call.
                ConnTask.BeginTrans()
                inTrans = True

                ' Source and target use the same table names; only the connection used to reach
                ' them differs.
                Dim myTempManagerFilterAppliedAccounts As String = "tblManagerAccountsList"
                Dim myRecManagerSharedFolderList As String = "tblManagerSharedFoldersList"
                Dim myRecManagerPermissionsList As String = "tblManagerPermissions"
                Dim myTempManagerAceTypes As String = "tblManagerAceTypes"
                Dim myTempManagerApplyonto As String = "tblManagerApplyontoOption"
                Dim myTempManagerApplyRules As String = "tblManagerSelectedApplyRules"
                Dim myTempManagerEnumHosts As String = "tblHostsListForObjectEnum"

                Dim strsql2 As String
                Dim strsql3 As String
                Dim strSql4 As String
                Dim strsql5 As String
                Dim strsql6 As String
                Dim strsql7 As String
                ' Example with task T1. In "Temp" mode, only the source rows tagged T1 are read,
                ' and every target table is emptied completely. In any other mode, every source
                ' row is read and only the target rows tagged T1 are removed, so other tasks' rows
                ' in the target stay.
                If iMode = "Temp" Then
                    strsql = "Select * from " & myTempManagerFilterAppliedAccounts & " Where [TaskName] = " & Quotes(iTaskName)
                    strsql2 = "Select * from " & myRecManagerSharedFolderList & " Where [TaskName] = " & Quotes(iTaskName)
                    strsql3 = "Select * from " & myRecManagerPermissionsList & " Where [TaskName] = " & Quotes(iTaskName)
                    strSql4 = "Select * from " & myTempManagerAceTypes & " Where [TaskName] = " & Quotes(iTaskName)
                    strsql5 = "Select * from " & myTempManagerApplyonto & " Where [TaskName] = " & Quotes(iTaskName)
                    strsql6 = "Select * from " & myTempManagerApplyRules & " Where [TaskName] = " & Quotes(iTaskName)
                    strsql7 = "Select * from " & myTempManagerEnumHosts & " Where [TaskName] = " & Quotes(iTaskName)

                    ' Clearing before the copy means that running the move again replaces the
                    ' target rows instead of adding a second set.
                    ConnTask.Execute("Delete from " & myTempManagerFilterAppliedAccounts, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myRecManagerSharedFolderList, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myRecManagerPermissionsList, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerAceTypes, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerApplyonto, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerApplyRules, , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerEnumHosts, , adExecuteNoRecords)
                Else
                    strsql = "Select * from " & myTempManagerFilterAppliedAccounts
                    strsql2 = "Select * from " & myRecManagerSharedFolderList
                    strsql3 = "Select * from " & myRecManagerPermissionsList
                    strSql4 = "Select * from " & myTempManagerAceTypes
                    strsql5 = "Select * from " & myTempManagerApplyonto
                    strsql6 = "Select * from " & myTempManagerApplyRules
                    strsql7 = "Select * from " & myTempManagerEnumHosts

                    ConnTask.Execute("Delete from " & myTempManagerFilterAppliedAccounts & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myRecManagerSharedFolderList & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myRecManagerPermissionsList & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerAceTypes & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerApplyonto & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerApplyRules & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                    ConnTask.Execute("Delete from " & myTempManagerEnumHosts & " Where [TaskName] =" & Quotes(iTaskName), , adExecuteNoRecords)
                End If

                ' Accounts are copied first. Each source row becomes one INSERT whose values are
                ' wrapped by Quotes.
                If OpenRecordSet(rs, strsql, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim sServer As String = String.Empty
                        ' A null ServerName is handed to Quotes as Nothing rather than as a DBNull
                        ' value.
                        If Not IsDBNull(rs("ServerName").value) Then
                            sServer = rs("ServerName").value
                        Else
                            sServer = Nothing
                        End If

                        ' With an empty task name the TaskName column is left out of the INSERT
                        ' entirely, so it is not written.
                        If Not ISEmpty(iTaskName) Then
                            ConnTask.Execute("Insert into " & myTempManagerFilterAppliedAccounts & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(iTaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(sServer) & "," & Quotes(rs("Account Name").value) & ")")
                        Else
                            ConnTask.Execute("Insert into " & myTempManagerFilterAppliedAccounts & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(sServer) & "," & Quotes(rs("Account Name").value) & ")")
                        End If

                        rs.MoveNext()
                    End While
                    ' The same rs object serves every source query, so it is closed after each
                    ' table before OpenRecordSet reopens it with the next statement.
                    rs.Close()
                End If

                ' Permissions and ACE type names are single-column copies that follow the same
                ' pattern as the accounts.
                If OpenRecordSet(rs, strsql3, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim sServer As String = String.Empty
                        If Not ISEmpty(iTaskName) Then
                            ConnTask.Execute("Insert into " & myRecManagerPermissionsList & "([TaskName],[Permissions]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Permissions").value) & ")")

                        Else
                            ConnTask.Execute("Insert into " & myRecManagerPermissionsList & "([Permissions]) values(" & Quotes(rs("Permissions").value) & ")")
                        End If

                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                If OpenRecordSet(rs, strSql4, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim sServer As String = String.Empty
                        If Not ISEmpty(iTaskName) Then
                            ConnTask.Execute("Insert into " & myTempManagerAceTypes & "([TaskName],[Name]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Name").value) & ")")

                        Else
                            ConnTask.Execute("Insert into " & myTempManagerAceTypes & "([Name]) values(" & Quotes(rs("Name").value) & ")")
                        End If

                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' Apply-onto rows carry a Name and Mode pair. Both are copied, with TaskName added
                ' only when a task name was passed.
                If OpenRecordSet(rs, strsql5, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim sServer As String = String.Empty
                        If Not ISEmpty(iTaskName) Then
                            ConnTask.Execute("Insert into " & myTempManagerApplyonto & "([TaskName],[Name],[Mode]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Name").value) & "," & Quotes(rs("Mode").value) & ")")
                        Else
                            ConnTask.Execute("Insert into " & myTempManagerApplyonto & "([Name],[Mode]) values(" & Quotes(rs("Name").value) & "," & Quotes(rs("Mode").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' A fresh recordset object is created for each table written through AddNew,
                ' because the previous one was closed by CloseRecordset.
                rs1 = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rs, strsql6, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    ' The WHERE 1=2 filter returns no rows. That gives an empty recordset with the
                    ' target table's columns, opened with optimistic locking for AddNew and
                    ' Update.
                    If OpenRecordSet(rs1, "SELECT * FROM " & myTempManagerApplyRules & " WHERE 1=2", ConnTask, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        While Not rs.EOF
                            ' Each source row adds one target row holding the eight rule flags
                            ' copied value for value; the two branches differ only in writing
                            ' TaskName.
                            rs1.AddNew()
                            If Not ISEmpty(iTaskName) Then
                                rs1("TaskName").Value = iTaskName
                                rs1("ResetAllAccountMode").Value = rs("ResetAllAccountMode").Value
                                rs1("ResetExistAccountMode").Value = rs("ResetExistAccountMode").Value
                                rs1("ModifyExistAccountMode").Value = rs("ModifyExistAccountMode").Value
                                rs1("RemoveExplicitAccount").Value = rs("RemoveExplicitAccount").Value
                                rs1("IncludeDescendants").Value = rs("IncludeDescendants").Value
                                rs1("AllowInheritance").Value = rs("AllowInheritance").Value
                                rs1("CopyInheritance").Value = rs("CopyInheritance").Value
                                rs1("RemoveInheritance").Value = rs("RemoveInheritance").Value
                                rs1.Update()
                            Else
                                rs1("ResetAllAccountMode").Value = rs("ResetAllAccountMode").Value
                                rs1("ResetExistAccountMode").Value = rs("ResetExistAccountMode").Value
                                rs1("ModifyExistAccountMode").Value = rs("ModifyExistAccountMode").Value
                                rs1("RemoveExplicitAccount").Value = rs("RemoveExplicitAccount").Value
                                rs1("IncludeDescendants").Value = rs("IncludeDescendants").Value
                                rs1("AllowInheritance").Value = rs("AllowInheritance").Value
                                rs1("CopyInheritance").Value = rs("CopyInheritance").Value
                                rs1("RemoveInheritance").Value = rs("RemoveInheritance").Value
                                rs1.Update()
                            End If
                            rs.MoveNext()
                        End While
                        CloseRecordset(rs1, True)
                    End If
                    rs.Close()
                End If

                rs1 = CreateObject("ADODB.Recordset")
                ' Shared folders are copied after the apply rules, the same way, with each field
                ' value assigned as read from the source.
                If OpenRecordSet(rs, strsql2, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    If OpenRecordSet(rs1, "SELECT * FROM " & myRecManagerSharedFolderList & " WHERE 1=2", ConnTask, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        While Not rs.EOF
                            rs1.AddNew()
                            If Not ISEmpty(iTaskName) Then
                                rs1("TaskName").Value = iTaskName
                                rs1("ReportID").Value = rs("ReportID").Value
                                rs1("ServerName").Value = rs("ServerName").Value
                                rs1("Folder Path").Value = rs("Folder Path").Value
                                rs1("Folder Level").Value = rs("Folder Level").Value
                                rs1("Include subFolders").Value = rs("Include subFolders").Value
                                rs1("DomainName").Value = rs("DomainName").Value
                                rs1.Update()
                            Else
                                rs1("ReportID").Value = rs("ReportID").Value
                                rs1("ServerName").Value = rs("ServerName").Value
                                rs1("Folder Path").Value = rs("Folder Path").Value
                                rs1("Folder Level").Value = rs("Folder Level").Value
                                rs1("Include subFolders").Value = rs("Include subFolders").Value
                                rs1("DomainName").Value = rs("DomainName").Value
                                rs1.Update()
                            End If
                            rs.MoveNext()
                        End While
                        CloseRecordset(rs1, True)
                    End If
                    rs.Close()
                End If

                ' Host rows use one of three column sets. Without a ProfileName, only host name,
                ' report name and object type are copied. With a ProfileName, it is copied too,
                ' and HostOption is added only when that field is not null.
                If OpenRecordSet(rs, strsql7, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        If Not ISEmpty(iTaskName) Then
                            If IsDBNull(rs("ProfileName").value) Then
                                ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rs("HostOption").value) Then
                                    ' In the branch with a task name these values go through
                                    ' ToString before Quotes; the branch without a task name
                                    ' passes most field values to Quotes directly.
                                    ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Host Name").value.ToString) & "," & Quotes(rs("Report Name").value.ToString) & "," & Quotes(rs("Enum Object Type").value.ToString) & "," & Quotes(rs("HostOption").value.ToString) & "," & Quotes(rs("ProfileName").value.ToString) & ")")
                                Else
                                    ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(iTaskName) & "," & Quotes(rs("Host Name").value.ToString) & "," & Quotes(rs("Report Name").value.ToString) & "," & Quotes(rs("Enum Object Type").value.ToString) & "," & Quotes(rs("ProfileName").value.ToString) & ")")
                                End If
                            End If
                        Else
                            If IsDBNull(rs("ProfileName").value) Then
                                ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rs("HostOption").value) Then
                                    ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("HostOption").value.ToString) & "," & Quotes(rs("ProfileName").value) & ")")
                                Else
                                    ConnTask.Execute("Insert into " & myTempManagerEnumHosts & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("ProfileName").value) & ")")
                                End If

                            End If
                        End If
                        rs.MoveNext()
                    End While
                    CloseRecordset(rs, True)
                End If
                ' The commit comes only after all seven tables were copied. Clearing inTrans right
                ' after keeps the handler from rolling back a committed transaction.
                ConnTask.CommitTrans()
                inTrans = False
                CloseConnection(ConnTask)

            End If
            ' The source connection is closed whether or not the target connection opened.
            CloseConnection(conn)
        End If

' Reached by falling through after the copy and by Resume Err from the handler. Either way, every
' object created above is passed to the close helpers here, including ones already closed earlier.
Err:
        If Not rs Is Nothing Then
            CloseRecordset(rs, True)
        End If
        If Not rs1 Is Nothing Then
            CloseRecordset(rs1, True)
        End If
        If Not conn Is Nothing Then
            CloseConnection(conn)
        End If
        If Not ConnTask Is Nothing Then
            CloseConnection(ConnTask)
        End If
        Exit Sub
Errhand:
        ' The log entry is written before the rollback and carries the number and description of
        ' the error that led here.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsForManagerTask")
        If inTrans Then
            inTrans = False
            ' inTrans is cleared first, so after this point the flag no longer reports an open
            ' transaction.
            ConnTask.RollbackTrans()
        End If
        ' Resume Err continues at the cleanup label, so the sub returns normally to its caller
        ' instead of raising the error.
        Resume Err
    End Sub


End Module
End Namespace
