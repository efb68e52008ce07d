' Copies the settings of one revoke task, which are spread over twelve tables, from the database
' at one path to the database at another path through late-bound ADO connections. The procedure
' opens both connections and starts a transaction on the destination. It then clears the
' destination rows that the copy replaces, reads each source table forward-only, and writes its
' rows either with INSERT statements or through an empty updatable recordset. The source type
' decides which side is filtered by task name, and a non-empty task name is written into every
' copied row. The destination transaction is committed after the last table is written; an error
' is logged and rolls it back, and then the shared cleanup closes every object.
Namespace NtfsSecurityReports

Partial Module ReportHelpers

#Region " Move Settings "

    ''' <summary>
    ''' applicationpath is the database read from and TaskApplicationPath is the database written
    ''' to. The string arguments are passed ByRef, but this body only reads them. SourceType chooses
    ''' the filtering mode at the branch below, and TaskName, when not empty, is used both to filter
    ''' and to tag the copied rows.
    ''' </summary>
    Private Sub WriteRevokeTaskRecords(ByRef SourceType As String, ByRef applicationpath As String, ByRef TaskApplicationPath As String, Optional ByVal TaskName As String = "", Optional ByVal isOrphaned As Boolean = False, Optional ByVal HandleSuffix As Boolean = False)
        ' Any failure skips every table not yet copied, and rows already deleted or inserted in
        ' the task database are rolled back.
        On Error GoTo ErrorIn

        ' All four are late-bound Objects created with CreateObject, so every ADO member call
        ' below is resolved at run time and a misspelt member only fails when that line runs.
        Dim tempconntsk, conntemp, rstTemp, rstback As Object

        ' Setting every variable to Nothing first lets the Is Nothing checks in the cleanup block
        ' work even when an error is raised before an object is created.
        rstTemp = Nothing : conntemp = Nothing : tempconntsk = Nothing : rstback = Nothing

        ' conntemp is the source connection and tempconntsk the destination. rstTemp is reused, in
        ' turn, as the reader for every source table.
        conntemp = CreateObject("ADODB.Connection")
        tempconntsk = CreateObject("ADODB.Connection")
        rstTemp = CreateObject("ADODB.Recordset")

        Dim svrName As String
        ' Records whether the destination transaction is open, so the error path rolls back only
        ' an uncommitted transaction.
        Dim inTrans As Boolean = False
        ' Each source table name is paired with a Task table name. The Query strings are chosen by
        ' the SourceType branch below.
        Dim OptionsTbl, OrphanedSIDsTbl, AccountsTbl, SharedFoldersTbl, PermissionsTbl, AceTypesTbl, FolderSearchTbl, FolderLevelsTbl, HostTbl, ReplaceAceTypesTbl, ApplyOntoTbl, SelectedEntriesTbl As String
        Dim TaskOptionsTbl, TaskOrphanedSIDsTbl, TaskAccountsTbl, TaskSharedFoldersTbl, TaskPermissionsTbl, TaskAceTypesTbl, TaskFolderSearchTbl, TaskFolderLevelsTbl, TaskHostTbl, TaskReplaceAceTypesTbl, TaskApplyOntoTbl, TaskSelectedEntriesTbl As String
        Dim OptionsQry, OrphanedSIDsQry, AccountsQry, SharedFoldersQry, PermissionsQry, AceTypesQry, FolderSearchQry, FolderLevelsQry, HostQry, ReplaceAceTypesQry, ApplyOntoQry, SelectedEntriesQry As String

        ' If either connection fails to open, OpenConnection returns False and no error is raised.
        ' The copy is then skipped without a log entry, and only the connections are closed.
        If OpenConnection(conntemp, applicationpath) Then
            If OpenConnection(tempconntsk, TaskApplicationPath) Then
                ' Everything written to the destination from here on, the deletes included, is one
                ' unit: it is kept only by the CommitTrans after the last table.
                tempconntsk.BeginTrans()
                inTrans = True

                OptionsTbl = "tblRevokeManageroptions"
                ' Every Task table name equals its source name, so each table is copied into the
                ' table of the same name in the other database. Changing only one name of a pair
                ' would point the reads and writes at different tables.
                TaskOptionsTbl = OptionsTbl
                OrphanedSIDsTbl = "tblRevokeManagerOrphanedSIDs"
                TaskOrphanedSIDsTbl = OrphanedSIDsTbl
                AccountsTbl = "tblRevokeManagerAccountsList"
                TaskAccountsTbl = AccountsTbl
                SharedFoldersTbl = "tblRevokeManagerSharedFoldersList"
                TaskSharedFoldersTbl = SharedFoldersTbl
                PermissionsTbl = "tblRevokeManagerPermissions"
                TaskPermissionsTbl = PermissionsTbl
                AceTypesTbl = "tblRevokeManagerAceTypes"
                TaskAceTypesTbl = AceTypesTbl
                FolderSearchTbl = "tblRevokeManagerFolderSearch"
                TaskFolderSearchTbl = FolderSearchTbl
                FolderLevelsTbl = "tblRevokeManagerFolderLevels"
                TaskFolderLevelsTbl = FolderLevelsTbl
                HostTbl = "tblHostsListForObjectEnum"
                TaskHostTbl = HostTbl
                ReplaceAceTypesTbl = "tblManagerReplaceAceTypes"
                TaskReplaceAceTypesTbl = ReplaceAceTypesTbl
                ApplyOntoTbl = "tblManagerReplaceApplyontoOption"
                TaskApplyOntoTbl = ApplyOntoTbl
                SelectedEntriesTbl = "tblManagerReplaceSelectedEntries"
                TaskSelectedEntriesTbl = SelectedEntriesTbl

                ' Worked example with TaskName "Nightly". When SourceType is "Temp", only the
                ' source rows tagged "Nightly" are read and every destination table is emptied
                ' first. For any other SourceType, every source row is read and only the
                ' destination rows tagged "Nightly" are deleted, so three source account rows
                ' become three new rows beside other tasks' rows.
                If SourceType = "Temp" Then
                    ' Quotes wraps the task name for the SQL text, and the same quoted name is
                    ' used in every table's filter.
                    OptionsQry = "Select * from " & OptionsTbl & " Where [TaskName] = " & Quotes(TaskName)
                    OrphanedSIDsQry = "Select * from " & OrphanedSIDsTbl & " Where [TaskName] = " & Quotes(TaskName)
                    AccountsQry = "Select * from " & AccountsTbl & " Where [TaskName] = " & Quotes(TaskName)
                    SharedFoldersQry = "Select * from " & SharedFoldersTbl & " Where [TaskName] = " & Quotes(TaskName)
                    PermissionsQry = "Select * from " & PermissionsTbl & " Where [TaskName] = " & Quotes(TaskName)
                    AceTypesQry = "Select * from " & AceTypesTbl & " Where [TaskName] = " & Quotes(TaskName)
                    FolderSearchQry = "Select * from " & FolderSearchTbl & " Where [TaskName] = " & Quotes(TaskName)
                    FolderLevelsQry = "Select * from " & FolderLevelsTbl & " Where [TaskName] = " & Quotes(TaskName)
                    HostQry = "Select * from " & HostTbl & " Where [TaskName] = " & Quotes(TaskName)
                    ReplaceAceTypesQry = "Select * from " & ReplaceAceTypesTbl & " Where [TaskName] = " & Quotes(TaskName)
                    ApplyOntoQry = "Select * from " & ApplyOntoTbl & " Where [TaskName] = " & Quotes(TaskName)
                    SelectedEntriesQry = "Select * from " & SelectedEntriesTbl & " Where [TaskName] = " & Quotes(TaskName)
                    ' The deletes have no WHERE clause, so all rows of every destination table are
                    ' removed, whatever the task name. The &H80 option is ADO's
                    ' adExecuteNoRecords, so no recordset is built for statements that return
                    ' nothing.
                    tempconntsk.Execute("Delete from " & TaskOptionsTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskOrphanedSIDsTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskAccountsTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskSharedFoldersTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskPermissionsTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskAceTypesTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskFolderSearchTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskFolderLevelsTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskHostTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskReplaceAceTypesTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskApplyOntoTbl, , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskSelectedEntriesTbl, , CShort(&H80))

                Else
                    ' Without a filter, every row in the source tables is copied, including any
                    ' TaskName value they carry. That source TaskName is replaced by the argument
                    ' when the argument is not empty.
                    OptionsQry = "Select * from " & OptionsTbl
                    OrphanedSIDsQry = "Select * from " & OrphanedSIDsTbl
                    AccountsQry = "Select * from " & AccountsTbl
                    SharedFoldersQry = "Select * from " & SharedFoldersTbl
                    PermissionsQry = "Select * from " & PermissionsTbl
                    AceTypesQry = "Select * from " & AceTypesTbl
                    FolderSearchQry = "Select * from " & FolderSearchTbl
                    FolderLevelsQry = "Select * from " & FolderLevelsTbl
                    HostQry = "Select * from " & HostTbl
                    ReplaceAceTypesQry = "Select * from " & ReplaceAceTypesTbl
                    ApplyOntoQry = "Select * from " & ApplyOntoTbl
                    SelectedEntriesQry = "Select * from " & SelectedEntriesTbl

                    ' Only the destination rows of this task are cleared, so copying the same task
                    ' again replaces its rows instead of duplicating them.
                    tempconntsk.Execute("Delete from " & TaskOptionsTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskOrphanedSIDsTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskAccountsTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskSharedFoldersTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskPermissionsTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskAceTypesTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskFolderSearchTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskFolderLevelsTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskHostTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskReplaceAceTypesTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskApplyOntoTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))
                    tempconntsk.Execute("Delete from " & TaskSelectedEntriesTbl & " Where [TaskName] =" & Quotes(TaskName), , CShort(&H80))

                End If

                ' When OpenRecordSet returns False, only this table is skipped and no error is
                ' raised. The transaction can then still commit with this table's destination rows
                ' deleted and not refilled.
                If OpenRecordSet(rstTemp, AccountsQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        svrName = String.Empty
                        ' A null ServerName becomes Nothing rather than DBNull, so that the value
                        ' passed to Quotes is a VB value.
                        If Not IsDBNull(rstTemp("ServerName").value) Then svrName = rstTemp("ServerName").value Else svrName = Nothing

                        ' With an empty task name the TaskName column is left out of the INSERT,
                        ' so the destination row gets whatever the table supplies for it. The same
                        ' branch appears in every table below.
                        If Not (ISEmpty(TaskName)) Then
                            ' Values are joined into the SQL text through Quotes, so the text
                            ' stored depends on how Quotes renders each field value.
                            tempconntsk.Execute("Insert into " & TaskAccountsTbl & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("ReportID").value) & "," & Quotes(svrName) & "," & Quotes(rstTemp("Account Name").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskAccountsTbl & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rstTemp("ReportID").value) & "," & Quotes(svrName) & "," & Quotes(rstTemp("Account Name").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' Permissions carries only one data column, copied row by row the same way as the
                ' accounts.
                If OpenRecordSet(rstTemp, PermissionsQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskPermissionsTbl & "([TaskName],[Permissions]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Permissions").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskPermissionsTbl & "([Permissions]) values(" & Quotes(rstTemp("Permissions").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' ACE type names are copied row by row, one INSERT per source row.
                If OpenRecordSet(rstTemp, AceTypesQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskAceTypesTbl & "([TaskName],[Name]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Name").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskAceTypesTbl & "([Name]) values(" & Quotes(rstTemp("Name").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' A fresh Recordset object is created for each AddNew block, so a recordset closed
                ' by CloseRecordset in an earlier block is never reopened.
                rstback = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rstTemp, OptionsQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    ' The condition 1=2 matches no row, so the recordset opens empty but carries
                    ' the table's fields. The optimistic lock makes it updatable, so AddNew and
                    ' Update insert rows without loading existing data, and the values are
                    ' assigned as field values rather than as quoted SQL text.
                    If OpenRecordSet(rstback, "SELECT * FROM " & TaskOptionsTbl & " WHERE 1=2", tempconntsk, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        Do While Not rstTemp.EOF
                            ' AddNew is called once per source row, before the branch, and both
                            ' branches end with Update. They differ only in whether TaskName is
                            ' set.
                            rstback.AddNew()
                            ' The nine option columns are copied field by field, so a column added
                            ' to the options table is copied only once it is listed in both
                            ' branches.
                            If Not (ISEmpty(TaskName)) Then
                                rstback("TaskName").Value = TaskName
                                rstback("RevokeAllAccount").Value = rstTemp("RevokeAllAccount").Value
                                rstback("RevokeSelectedAccount").Value = rstTemp("RevokeSelectedAccount").Value
                                rstback("RevokeAllAccountsoption").Value = rstTemp("RevokeAllAccountsoption").Value
                                rstback("RevokeSelectedAccountsoption").Value = rstTemp("RevokeSelectedAccountsoption").Value
                                rstback("RevokeAllpermissions").Value = rstTemp("RevokeAllpermissions").Value
                                rstback("RevokeSelectedpermissions").Value = rstTemp("RevokeSelectedpermissions").Value
                                rstback("ExactPermissionMode").Value = rstTemp("ExactPermissionMode").Value
                                rstback("RevokeOrphanedAccount").Value = rstTemp("RevokeOrphanedAccount").Value
                                rstback("ReplacePermissions").Value = rstTemp("ReplacePermissions").Value
                                rstback.Update()
                            Else
                                rstback("RevokeAllAccount").Value = rstTemp("RevokeAllAccount").Value
                                rstback("RevokeSelectedAccount").Value = rstTemp("RevokeSelectedAccount").Value
                                rstback("RevokeAllAccountsoption").Value = rstTemp("RevokeAllAccountsoption").Value
                                rstback("RevokeSelectedAccountsoption").Value = rstTemp("RevokeSelectedAccountsoption").Value
                                rstback("RevokeAllpermissions").Value = rstTemp("RevokeAllpermissions").Value
                                rstback("RevokeSelectedpermissions").Value = rstTemp("RevokeSelectedpermissions").Value
                                rstback("ExactPermissionMode").Value = rstTemp("ExactPermissionMode").Value
                                rstback("RevokeOrphanedAccount").Value = rstTemp("RevokeOrphanedAccount").Value
                                rstback("ReplacePermissions").Value = rstTemp("ReplacePermissions").Value
                                rstback.Update()
                            End If
                            rstTemp.MoveNext()
                        Loop
                        ' If the destination recordset cannot be opened, the loop is skipped, but
                        ' the source recordset is still closed below.
                        CloseRecordset(rstback, True)
                    End If
                    rstTemp.Close()
                End If

                ' Orphaned SIDs are copied one INSERT per row, and the SID value is quoted as
                ' text.
                If OpenRecordSet(rstTemp, OrphanedSIDsQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskOrphanedSIDsTbl & "([TaskName],[SID]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("SID").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskOrphanedSIDsTbl & "([SID]) values(" & Quotes(rstTemp("SID").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' The replace ACE types use the same single Name column layout as the ACE types
                ' above.
                If OpenRecordSet(rstTemp, ReplaceAceTypesQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskReplaceAceTypesTbl & "([TaskName],[Name]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Name").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskReplaceAceTypesTbl & "([Name]) values(" & Quotes(rstTemp("Name").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' Each apply-onto row copies both Name and Mode, and both are quoted as text.
                If OpenRecordSet(rstTemp, ApplyOntoQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskApplyOntoTbl & "([TaskName],[Name],[Mode]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Name").value) & "," & Quotes(rstTemp("Mode").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskApplyOntoTbl & "([Name],[Mode]) values(" & Quotes(rstTemp("Name").value) & "," & Quotes(rstTemp("Mode").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' Each selected entry copies the user name, the share path and the old permissions
                ' together.
                If OpenRecordSet(rstTemp, SelectedEntriesQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskSelectedEntriesTbl & "([TaskName],[User Name],[Share Path],[Old Permissions]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("User Name").value) & "," & Quotes(rstTemp("Share Path").value) & "," & Quotes(rstTemp("Old Permissions").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskSelectedEntriesTbl & "([User Name],[Share Path],[Old Permissions]) values(" & Quotes(rstTemp("User Name").value) & "," & Quotes(rstTemp("Share Path").value) & "," & Quotes(rstTemp("Old Permissions").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' Each folder search row copies its start string and its end string.
                If OpenRecordSet(rstTemp, FolderSearchQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then
                            tempconntsk.Execute("Insert into " & TaskFolderSearchTbl & "([TaskName],[SearchStartString],[SearchEndString]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("SearchStartString").value) & "," & Quotes(rstTemp("SearchEndString").value) & ")")
                        Else
                            tempconntsk.Execute("Insert into " & TaskFolderSearchTbl & "([SearchStartString],[SearchEndString]) values(" & Quotes(rstTemp("SearchStartString").value) & "," & Quotes(rstTemp("SearchEndString").value) & ")")
                        End If
                        rstTemp.MoveNext()
                    Loop
                    rstTemp.Close()
                End If

                ' The folder level settings are copied through an empty updatable recordset, the
                ' same way as the options table.
                rstback = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rstTemp, FolderLevelsQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    ' Six level and suffix columns are copied per row, with the same
                    ' empty-recordset technique as the options table.
                    If OpenRecordSet(rstback, "SELECT * FROM " & TaskFolderLevelsTbl & " WHERE 1=2", tempconntsk, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        Do While Not rstTemp.EOF
                            rstback.AddNew()
                            If Not (ISEmpty(TaskName)) Then
                                rstback("TaskName").Value = TaskName
                                rstback("ApplyUptoNlevel").Value = rstTemp("ApplyUptoNlevel").Value
                                rstback("ApplyonNlevel").Value = rstTemp("ApplyonNlevel").Value
                                rstback("ApplyafterNlevel").Value = rstTemp("ApplyafterNlevel").Value
                                rstback("ApplyLeafNodes").Value = rstTemp("ApplyLeafNodes").Value
                                rstback("Subfolderlevel").Value = rstTemp("Subfolderlevel").Value
                                rstback("RevokeSuffix").Value = rstTemp("RevokeSuffix").Value
                                rstback.Update()
                            Else
                                rstback("ApplyUptoNlevel").Value = rstTemp("ApplyUptoNlevel").Value
                                rstback("ApplyonNlevel").Value = rstTemp("ApplyonNlevel").Value
                                rstback("ApplyafterNlevel").Value = rstTemp("ApplyafterNlevel").Value
                                rstback("ApplyLeafNodes").Value = rstTemp("ApplyLeafNodes").Value
                                rstback("Subfolderlevel").Value = rstTemp("Subfolderlevel").Value
                                rstback("RevokeSuffix").Value = rstTemp("RevokeSuffix").Value
                                rstback.Update()
                            End If
                            rstTemp.MoveNext()
                        Loop
                        CloseRecordset(rstback, True)
                    End If
                    rstTemp.Close()
                End If

                rstback = CreateObject("ADODB.Recordset")
                ' The shared folder rows are copied the same way, so nulls in the source fields
                ' are assigned as they are rather than through Quotes.
                If OpenRecordSet(rstTemp, SharedFoldersQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    If OpenRecordSet(rstback, "SELECT * FROM " & TaskSharedFoldersTbl & " WHERE 1=2", tempconntsk, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        Do While Not rstTemp.EOF
                            rstback.AddNew()
                            If Not (ISEmpty(TaskName)) Then
                                rstback("TaskName").Value = TaskName
                                rstback("ReportID").Value = rstTemp("ReportID").Value
                                ' ServerName is assigned as the raw field value here, including
                                ' null, unlike the accounts table, where null is turned into
                                ' Nothing before quoting.
                                rstback("ServerName").Value = rstTemp("ServerName").Value
                                rstback("Folder Path").Value = rstTemp("Folder Path").Value
                                rstback("Folder Level").Value = rstTemp("Folder Level").Value
                                rstback("Include subFolders").Value = rstTemp("Include subFolders").Value
                                rstback("Include Files").Value = rstTemp("Include Files").Value
                                rstback("DomainName").Value = rstTemp("DomainName").Value
                                rstback.Update()
                            Else
                                rstback("ReportID").Value = rstTemp("ReportID").Value
                                rstback("ServerName").Value = rstTemp("ServerName").Value
                                rstback("Folder Path").Value = rstTemp("Folder Path").Value
                                rstback("Folder Level").Value = rstTemp("Folder Level").Value
                                rstback("Include subFolders").Value = rstTemp("Include subFolders").Value
                                rstback("Include Files").Value = rstTemp("Include Files").Value
                                rstback("DomainName").Value = rstTemp("DomainName").Value
                                rstback.Update()
                            End If
                            rstTemp.MoveNext()
                        Loop
                        CloseRecordset(rstback, True)
                    End If
                    rstTemp.Close()
                End If

                ' Which host columns are inserted depends on which optional source fields are
                ' null, so each row takes one of three INSERT shapes.
                If OpenRecordSet(rstTemp, HostQry, conntemp, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    Do While Not rstTemp.EOF
                        If Not (ISEmpty(TaskName)) Then

                            ' A null ProfileName takes the three-column INSERT, so HostOption is
                            ' not copied for that row even when the source holds one.
                            If IsDBNull(rstTemp("ProfileName").value) Then
                                tempconntsk.Execute("Insert into " & TaskHostTbl & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Host Name").value) & "," & Quotes(rstTemp("Report Name").value) & "," & Quotes(rstTemp("Enum Object Type").value) & ")")
                            Else
                                ' HostOption is included only when it is not null; otherwise the
                                ' insert carries the profile name without it.
                                If Not IsDBNull(rstTemp("HostOption").value) Then
                                    ' In the task-name branch every field goes through ToString
                                    ' before Quotes. In the branch without a task name, only
                                    ' HostOption does.
                                    tempconntsk.Execute("Insert into " & TaskHostTbl & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Host Name").value.ToString) & "," & Quotes(rstTemp("Report Name").value.ToString) & "," & Quotes(rstTemp("Enum Object Type").value.ToString) & "," & Quotes(rstTemp("HostOption").value.ToString) & "," & Quotes(rstTemp("ProfileName").value.ToString) & ")")
                                Else
                                    tempconntsk.Execute("Insert into " & TaskHostTbl & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rstTemp("Host Name").value.ToString) & "," & Quotes(rstTemp("Report Name").value.ToString) & "," & Quotes(rstTemp("Enum Object Type").value.ToString) & "," & Quotes(rstTemp("ProfileName").value.ToString) & ")")
                                End If
                            End If

                        Else
                            ' Same three cases as the task-name branch, without the TaskName
                            ' column.
                            If IsDBNull(rstTemp("ProfileName").value) Then
                                tempconntsk.Execute("Insert into " & TaskHostTbl & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rstTemp("Host Name").value) & "," & Quotes(rstTemp("Report Name").value) & "," & Quotes(rstTemp("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rstTemp("HostOption").value) Then
                                    tempconntsk.Execute("Insert into " & TaskHostTbl & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rstTemp("Host Name").value) & "," & Quotes(rstTemp("Report Name").value) & "," & Quotes(rstTemp("Enum Object Type").value) & "," & Quotes(rstTemp("HostOption").value.ToString) & "," & Quotes(rstTemp("ProfileName").value) & ")")
                                Else
                                    tempconntsk.Execute("Insert into " & TaskHostTbl & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rstTemp("Host Name").value) & "," & Quotes(rstTemp("Report Name").value) & "," & Quotes(rstTemp("Enum Object Type").value) & "," & Quotes(rstTemp("ProfileName").value) & ")")
                                End If
                            End If
                        End If
                        rstTemp.MoveNext()
                    Loop
                    ' The host recordset is released through CloseRecordset rather than Close, and
                    ' the cleanup block later checks rstTemp again.
                    CloseRecordset(rstTemp, True)
                End If
                ' Commit comes only after all twelve tables have been attempted. inTrans is
                ' cleared at once, so an error while closing afterwards cannot try to roll back a
                ' committed transaction.
                tempconntsk.CommitTrans()
                inTrans = False
                CloseConnection(tempconntsk)
            End If
            ' Also reached when the destination fails to open, so the source connection is closed
            ' on that path too.
            CloseConnection(conntemp)
        End If

' The success path falls through into this label, so the cleanup runs after both a normal finish
' and an error. Objects already closed above are passed to the close helpers again here.
ErrHandler:
        ' Each object is tested before closing because an error can occur before some of them are
        ' opened.
        If Not rstTemp Is Nothing Then CloseRecordset(rstTemp, True)
        If Not rstback Is Nothing Then CloseRecordset(rstback, True)
        If Not conntemp Is Nothing Then CloseConnection(conntemp)
        If Not tempconntsk Is Nothing Then CloseConnection(tempconntsk)
        Exit Sub

' Reached from On Error GoTo whenever any statement after the first line of the procedure raises
' an error.
ErrorIn:
        ' The entry is written under the fixed labels "mGlob" and
        ' "MoveSettingsInfoOfPermissionsForRevokeTask", so searches of the log must use those
        ' strings.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsForRevokeTask")
        ' Rolling back undoes both the deletes and the inserts, so the destination keeps the task
        ' settings it had before the call.
        If inTrans Then
            inTrans = False
            tempconntsk.RollbackTrans()
        End If
        ' Resume clears the error and continues at the cleanup label, which ends with Exit Sub, so
        ' the caller sees a normal return and the failure is visible only in the log.
        Resume ErrHandler
    End Sub

#End Region

End Module

End Namespace
