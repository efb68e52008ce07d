' Checks whether the audit event tables hold rows for a report type, checks whether a domain has
' alert settings, and copies a scheduled task's report rows and settings between the scheduled
' store and a temporary store. MoveDataForGrantTask takes a direction ("Temp" or anything else)
' and the backend type, and from them resolves which store is the source and which is the
' destination. It then copies report rows, then settings, using Access or SQL helpers.
' CopyScheduledReportRows does the Access copy inside one transaction on the destination
' connection, so a failure leaves the destination as it was.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Returns True only when HasData finds at least one row for the event filter that the report
    ''' type maps to. Report types with no Case, and queries with no rows, fall through to the
    ''' function's default value of False, as does any exception.
    ''' </summary>
    Public Function CheckEventsDataExistsinDB(ByVal strReportID As AuditReportType) As Boolean
        Dim bNTFSAuditorAvailable As Boolean
        Dim strQuery As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim strPreTableName As String = String.Empty
        Dim strBackEndType As String
        strBackEndType = ""


        Try
            strBackEndType = ADConnectionManager.GetSQLDBName()
            ' When the configured SQL database name matches NTFS_AUDITOR, the event tables are per
            ' machine and get the machine name as a prefix. For example, on a machine named SRV01
            ' the share table becomes "SRV01NTFS_Share_Events_Dumps". Otherwise the unprefixed
            ' name is used.
            If String.Equals(strBackEndType, NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                bNTFSAuditorAvailable = True
            Else
                bNTFSAuditorAvailable = False
            End If
            ' Each Case builds the same shape of query, SELECT * from the chosen dump table
            ' filtered on [Event ID]. The ID is written as a quoted string literal, so the
            ' comparison follows the column's stored text.
            Select Case strReportID

                Case AuditReportType.SharesAccess
                    strWhere = " WHERE ([Event ID]= '5140')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Share_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Share_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere

                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                Case AuditReportType.SharesAdded
                    strWhere = " WHERE ([Event ID]= '5142')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Share_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Share_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                Case AuditReportType.SharesDeleted
                    strWhere = " WHERE ([Event ID]= '5144')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Share_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Share_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                Case AuditReportType.SharesModified
                    strWhere = " WHERE ([Event ID]= '5143')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Share_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Share_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                ' Both report types share one event ID and table, so they always give the same
                ' answer.
                Case AuditReportType.PermissionChange, AuditReportType.OwnerChange
                    strWhere = " WHERE ([Event ID]= '4670')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Change_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Change_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                Case AuditReportType.FileSystemActivity
                    strWhere = " WHERE ([Event ID]= '4663')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_File_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_File_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
                ' Combines the four share event IDs used by the single-share cases. The result is
                ' True if rows for any one of them exist.
                Case AuditReportType.ShareAllChanges
                    strWhere = " WHERE ([Event ID]= '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144')"
                    If (bNTFSAuditorAvailable) Then
                        strPreTableName = System.Environment.MachineName() & "NTFS_Share_Events_Dumps"
                    Else
                        strPreTableName = "NTFS_Share_Events_Dumps"
                    End If
                    strQuery = "SELECT * FROM [" & strPreTableName & "]" & strWhere
                    If HasData(strQuery, strBackEndType) Then
                        CheckEventsDataExistsinDB = True
                        Exit Function
                    End If
            End Select

        Catch ex As Exception
            ' After logging, the method returns False, so a caller cannot tell a failed query from
            ' an empty table.
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "CheckDataExistsinDB")
            CheckEventsDataExistsinDB = False
        End Try
    End Function

    'Checks whether the domain is configured for alerts
    Public Function CheckDomainConfiguredForAlert(ByVal strDomainName As String) As Boolean
        ' Loads the alert settings and returns True at the first entry whose DomainName matches,
        ' ignoring case. A Nothing or empty list gives False. If loading or comparing throws, the
        ' error is logged and the function ends without a Return, which yields the default False.
        Try
            Dim currentAlerts As List(Of NTFSSecurityManagementSuiteCommon.Channel.ListenerMissionSettings) = Nothing
            currentAlerts = GetAlertSettingsFromXML()
            If (Not currentAlerts Is Nothing) AndAlso currentAlerts.Count > 0 Then
                For Each alert As NTFSSecurityManagementSuiteCommon.Channel.ListenerMissionSettings In currentAlerts
                    If String.Equals(strDomainName, alert.DomainName, StringComparison.InvariantCultureIgnoreCase) Then
                        Return True
                    End If
                Next

            End If
            Return False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "CheckDomainConfiguredForAlert")
        End Try
    End Function

    '********************************************************************************************************************
    'Procedure  : MoveDataForGrantTask
    'Description: Handles the data moving between DB for new Scheduler.
    'Parameters : 
    '           : I/strMoveDataTo(String)  - From where to which table data needs to be moved
    '           : O/ScheduledTaskInfo(Object)      - Class object of the particular Schedule
    'Returns    : NA
    'Date       : 15-June-2012
    '********************************************************************************************************************

    Public Sub MoveDataForGrantTask(ByVal strMoveDataTo As String, ByRef ScheduledTaskInfo As ScheduledTaskInfo2)
        Dim strTempTable As String
        Dim strScheduledTable As String
        Dim strTempTableRes As String = String.Empty
        Dim strScheduledTableRes As String = String.Empty

        Dim hasCustomData, isGrantPermissions, isRevokePermissions As Boolean
        Cursor.Current = Cursors.WaitCursor
        ' The direction decides the roles of the two stores. For "Temp", the source
        ' (strScheduledTable) is MANAGER_INFO_DB and the destination (strTempTable) is
        ' TempScheduleInfo. For any other value the two are swapped. The variable names therefore
        ' describe source and destination, not fixed stores.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If strMoveDataTo = "Temp" Then
                strScheduledTable = Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB)
                strTempTable = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
            Else
                strScheduledTable = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
                strTempTable = Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB)
            End If
        Else 'If sql database
            ' For SQL, the result table names are resolved only when moving to Temp. In the other
            ' direction they stay empty strings and are passed on as such.
            If strMoveDataTo = "Temp" Then
                strScheduledTable = Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
                strScheduledTableRes = Gobj_Manager_DataHandler.GetTableResName(MANAGER_INFO_DB)
                strTempTable = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTempTableRes = Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                strScheduledTable = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTempTable = Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
            End If
        End If
        ' The task name selects which rows are copied or deleted in the helpers below.
        Dim strSchedule = ScheduledTaskInfo.TaskName
        hasCustomData = ScheduledTaskInfo.HasCustomData

        If ScheduledTaskInfo.ScheduledPermissionCategory = PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            isGrantPermissions = True
            isRevokePermissions = False
        End If
        If ScheduledTaskInfo.ScheduledPermissionCategory = PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            isGrantPermissions = False
            isRevokePermissions = True
        End If

        ' Report rows are copied first. Access goes through CopyScheduledReportRows, while SQL
        ' goes through a helper that also receives the result table names.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CopyScheduledReportRows(strMoveDataTo, strScheduledTable, strTempTable, strSchedule)


        Else
            MoveExportInfoOfPermissionsForTaskSQL(strMoveDataTo, strScheduledTable, strTempTable, strScheduledTableRes, strTempTableRes, strSchedule)

        End If

        ' Settings are moved after the report rows, using the same source, destination and task
        ' name. The two flags tell the helper whether user-list or share-list selections must be
        ' carried over.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            MoveSettingsInfoForManagerTask(strMoveDataTo, strScheduledTable, strTempTable, strSchedule, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)

        Else
            MoveSettingsInfoOfPermissionsForManagerTaskSQL(strMoveDataTo, strScheduledTable, strTempTable, strSchedule, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
        End If

        ' Restores the cursor set at the start of the method. The wait cursor is shown only while
        ' the two copy steps run.
        Cursor.Current = Cursors.Default
    End Sub
    '********************************************************************************************************************
    'Procedure  : CopyScheduledReportRows
    'Description: Handles the data moving between Temp and Schedule table.
    'Parameters : 
    '           : IO/strMoveDataTo(String)  - From where to which table data transfer to be done
    '            : I/strScheduledTable(String)     - Schedule table name
    '           : I/strTempTable(String)          - Temp table name    
    '           : I/strScheduleTaskName(String)  -  Schedule task name
    'Returns    : NA
    'Date       : 5-Sep-2012
    '********************************************************************************************************************

    Private Sub CopyScheduledReportRows(ByRef strMoveDataTo As String, ByRef strScheduledTable As String, ByRef strTempTable As String, Optional ByRef strScheduleTaskName As String = "")

        ' Any ADO error jumps to the handler, which logs it, rolls back what was already deleted or
        ' inserted in the destination and resumes at CleanUp. The routine therefore never raises
        ' to the caller.
        On Error GoTo DbErrorHandler

        ' oCon_Scheduled reads from the source store and oCon_Modified writes to the destination
        ' store. Each is opened on the name passed in for that role.
        Dim oCon_Modified As Object = Nothing, oCon_Scheduled As Object = Nothing
        Dim oRSet As Object = Nothing
        Dim bIsConnectionModifiedObjOpen, bIsConnectionScheduledObjOpen As Boolean
        Dim bIsRecordsetObjOpen As Boolean = False
        Dim bInTrans As Boolean = False
        Dim strSelectSQL, strInsertSelectSQL, strTableName, strTableName_Modified As String
        strSelectSQL = String.Empty : strInsertSelectSQL = String.Empty : strTableName = String.Empty : bIsConnectionScheduledObjOpen = False : strTableName_Modified = String.Empty : bIsConnectionModifiedObjOpen = False

        ' The ADO objects are created and opened only for an Access backend. Under any other
        ' backend both open flags stay False, nothing is copied, and only the cleanup block runs.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            oCon_Scheduled = CreateObject("ADODB.Connection")
            oCon_Modified = CreateObject("ADODB.Connection")
            oRSet = CreateObject("ADODB.Recordset")
            bIsConnectionScheduledObjOpen = OpenConnection(oCon_Scheduled, strScheduledTable)
            bIsConnectionModifiedObjOpen = OpenConnection(oCon_Modified, strTempTable)
        End If

        If (bIsConnectionScheduledObjOpen) Then
            If (bIsConnectionModifiedObjOpen) Then
                ' The delete and every insert run in one transaction on the destination
                ' connection. They are committed together, or rolled back together by the error
                ' handler.
                oCon_Modified.BeginTrans()
                bInTrans = True
                ' For "Temp", the whole destination table is emptied and only the task's rows are
                ' read from the source. In the other direction, only the task's rows are deleted
                ' in the destination and every source row is read. For example, moving task
                ' "Weekly" to Temp clears the temp table and copies Weekly's rows into it. Moving
                ' back removes Weekly's old rows from the scheduled store and copies all temp rows
                ' in.
                If strMoveDataTo = "Temp" Then

                    strTableName = "tblManagerScheduledReports"
                    strTableName_Modified = strTableName
                    strSelectSQL = "Select * from " & strTableName & " Where [TaskName] = " & Quotes(strScheduleTaskName)

                    oCon_Modified.Execute("Delete from " & strTableName_Modified, , adExecuteNoRecords)
                Else

                    strTableName = "tblManagerScheduledReports"
                    strTableName_Modified = strTableName
                    strSelectSQL = "Select * from " & strTableName
                    oCon_Modified.Execute("Delete from " & strTableName_Modified & " Where [TaskName] =" & Quotes(strScheduleTaskName), , adExecuteNoRecords)

                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                    ' A forward-only, read-only recordset is enough because the rows are read
                    ' once, in order, and never updated.
                    bIsRecordsetObjOpen = OpenRecordSet(oRSet, strSelectSQL, oCon_Scheduled, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

                End If
                If (bIsRecordsetObjOpen) Then
                    Do While (Not oRSet.EOF)
                        ' When a task name is given, each inserted row is stamped with it,
                        ' whatever TaskName the source row had. When ISEmpty reports the name
                        ' empty, the TaskName column is left out of the insert.
                        If Not ISEmpty(strScheduleTaskName) Then
                            ' Every value is passed through Quotes before being concatenated into
                            ' the INSERT. The seven column names must stay in the same order as
                            ' the values list.
                            oCon_Modified.Execute("Insert into " & strTableName_Modified & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[File Name],[Report Title]) values(" & Quotes(strScheduleTaskName) & "," & Quotes(oRSet("Report Name").value) & "," & Quotes(oRSet("Export").value) & "," & Quotes(oRSet("Export Path").value) & "," & Quotes(oRSet("Export Format").value) & "," & Quotes(oRSet("File Name").value) & "," & Quotes(oRSet("Report Title").value) & " )")

                        Else
                            oCon_Modified.Execute("Insert into " & strTableName_Modified & "([Report Name],[Export],[Export Path],[Export Format],[File Name],[Report Title]) values(" & Quotes(oRSet("Report Name").value) & "," & Quotes(oRSet("Export").value) & "," & Quotes(oRSet("Export Path").value) & "," & Quotes(oRSet("Export Format").value) & "," & Quotes(oRSet("File Name").value) & "," & Quotes(oRSet("Report Title").value) & " )")

                        End If

                        ' Advancing is required for the EOF test to end the loop. Without MoveNext
                        ' the same row would be inserted endlessly.
                        oRSet.MoveNext()
                    Loop
                    Call CloseRecordset(oRSet)
                End If
                ' The commit happens only after all rows are inserted. bInTrans is cleared right
                ' away so that a later error does not try to roll back a transaction that is
                ' already committed.
                oCon_Modified.CommitTrans()
                bInTrans = False
                Call CloseConnection(oCon_Scheduled)
            End If
            Call CloseConnection(oCon_Modified)
        End If

' CleanUp runs on both the normal and the error path. It closes every ADO object that was created,
' including ones already closed above.
CleanUp:
        If (oRSet IsNot Nothing) Then
            Call CloseRecordset(oRSet)
        End If
        If (oCon_Scheduled IsNot Nothing) Then
            Call CloseConnection(oCon_Scheduled)
        End If
        If (oCon_Modified IsNot Nothing) Then
            Call CloseConnection(oCon_Modified)
        End If
        Exit Sub

DbErrorHandler:
        ' Logs the ADO error, then rolls back the destination transaction only if one is still
        ' open. The destination therefore keeps its previous rows when a delete or insert fails
        ' partway.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfPermissionsForTask")
        If bInTrans Then
            bInTrans = False
            oCon_Modified.RollbackTrans()
        End If
        ' Resume clears the error and continues at CleanUp. Control does not return to the failing
        ' statement, and the caller sees a normal return.
        Resume CleanUp
    End Sub

End Module
End Namespace
