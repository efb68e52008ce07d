' Copies one scheduled task's settings between two databases. It reads rows from the database
' opened on destDB and writes them into the one opened on sourceDB, stamping each row with
' TaskName. Both sides use the same table names, built from the SQL table prefix. When TaskType is
' "Temp", the whole target table is cleared and only rows already tagged with TaskName are read;
' any other type deletes just that task's rows in the target and copies every row from the reader.
' Each table goes through the same steps in order: delete, open a recordset, insert each row, then
' close. All of them share one recordset variable.
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NTFSSecurityManagementSuite

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    Private Sub SaveTaskRecords(ByRef TaskType As String, ByRef destDB As String, ByRef sourceDB As String, ByRef IsBackup As Boolean, ByVal Permission As String, ByVal SourceTab As String, Optional ByRef TaskName As String = "", Optional ByRef IsPermList As Boolean = False, Optional ByRef IsSecurityReportHostList As Boolean = False, Optional ByRef IsInputHostList As Boolean = False)
        ' Any failing delete, insert or field read stops the copy; the error is logged and the
        ' connections are closed.
        On Error GoTo SaveTaskRecordsErr
        Dim Dest_Conn As Object = Nothing, Dest_RS As Object, Src_Conn As Object
        Src_Conn = Nothing : Dest_RS = Nothing
        ' Both connections must open before anything is deleted or copied. If only the destDB
        ' connection opens, it is still closed further down.
        If OpenDBConnectionEx(Dest_Conn, destDB) Then
            If OpenDBConnectionEx(Src_Conn, sourceDB) Then
                Dim sourceTable As String, DestTable As String, sourceselect As String
                ' For example, with TaskName "T1": Temp empties the target table and refills it
                ' with the reader's "T1" rows. Any other type keeps other tasks' rows in the
                ' target and copies every reader row under "T1".
                If TaskType = "Temp" Then
                    DestTable = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblSchedules]"
                    sourceTable = DestTable
                    sourceselect = "Select * from " & DestTable & " Where [TaskName] = " & Quotes(TaskName)
                    ' Here the entire target table is emptied, not just this task's rows, so
                    ' afterwards it holds only the copied task.
                    Src_Conn.Execute("Delete from " & sourceTable, , adExecuteNoRecords)
                Else
                    DestTable = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblSchedules]"
                    sourceTable = DestTable
                    sourceselect = "Select * from " & DestTable
                    Src_Conn.Execute("Delete from " & sourceTable & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                End If
                ' Rows are read through Dest_Conn (destDB) and written through Src_Conn
                ' (sourceDB). If this recordset fails to open, the delete above has already run
                ' and the target stays cleared.
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(Dest_Conn, Dest_RS, sourceselect) Then
                    Do While Not Dest_RS.EOF
                        If IsBackup Then
                            If Not IsEmpty(TaskName) Then
                                ' Host Input Option goes through ValueOrDefault with 0 and is
                                ' inserted unquoted, so a null field becomes 0. The other fields
                                ' are wrapped by Quotes.
                                Src_Conn.Execute("Insert into " & sourceTable & "([TaskName],[Src Name],[RLevel],[STab],[Host Input Option]) " & "values(" & Quotes(TaskName) & "," & Quotes(Dest_RS("Src Name").value) & "," & Quotes(Dest_RS("RLevel").value) & "," & Quotes(Dest_RS("STab").value) & "," & ValueOrDefault(Dest_RS("Host Input Option").value, 0) & ")")
                            Else
                                Src_Conn.Execute("Insert into " & sourceTable & "([Src Name],[RLevel],[STab],[Host Input Option]) " & "values(" & Quotes(Dest_RS("Src Name").value) & "," & Quotes(Dest_RS("RLevel").value) & "," & Quotes(Dest_RS("STab").value) & "," & ValueOrDefault(Dest_RS("Host Input Option").value, 0) & ")")
                            End If
                        Else
                            If Not IsEmpty(TaskName) Then
                                Src_Conn.Execute("Insert into " & sourceTable & "([TaskName],[Src Name],[RLevel],[STab], [Host Input Option]) " & "values(" & Quotes(TaskName) & "," & Quotes(Dest_RS("Src Name").value) & "," & Quotes(Dest_RS("RLevel").value) & "," & Quotes(Dest_RS("STab").value) & "," & ValueOrDefault(Dest_RS("Host Input Option").value, 0) & ")")
                            Else
                                Src_Conn.Execute("Insert into " & sourceTable & "([Src Name],[RLevel],[STab], [Host Input Option]) " & "values(" & Quotes(Dest_RS("Src Name").value) & "," & Quotes(Dest_RS("RLevel").value) & "," & Quotes(Dest_RS("STab").value) & "," & ValueOrDefault(Dest_RS("Host Input Option").value, 0) & ")")
                            End If
                        End If
                        ' Err is cleared before advancing so that the check below reflects only
                        ' MoveNext. A nonzero number ends the copy of this table.
                        Err.Clear()
                        Dest_RS.MoveNext()
                        If Err.Number <> 0 Then Exit Do
                    Loop
                    Dest_RS.Close()
                End If
                ' Domain scan options and domain host lists are copied only for backups that carry
                ' a task name. The variable sourceTable is reused here to hold the scan option
                ' table.
                If IsBackup And (Not IsEmpty(TaskName)) Then
                    Dim destTable1 As String, destTable2 As String, sourceselect1 As String, sourceTable1 As String
                    If TaskType = "Temp" Then
                        destTable1 = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanOption]"
                        sourceTable = destTable1
                        destTable2 = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblDomainSummaryHostsList]"
                        sourceTable1 = destTable2
                        sourceselect = "Select * from " & destTable1 & " Where [TaskName] = " & Quotes(TaskName)
                        sourceselect1 = "Select * from " & destTable2 & " Where [TaskName] = " & Quotes(TaskName)
                        ' Both tables are emptied before either one is copied.
                        Src_Conn.Execute("Delete from " & sourceTable, , adExecuteNoRecords)
                        Src_Conn.Execute("Delete from " & sourceTable1, , adExecuteNoRecords)
                    Else
                        destTable1 = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblDomainScanOption]"
                        sourceTable = destTable1
                        destTable2 = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblDomainSummaryHostsList]"
                        sourceTable1 = destTable2
                        sourceselect = "Select * from " & destTable1
                        sourceselect1 = "Select * from " & destTable2
                        Src_Conn.Execute("Delete from " & sourceTable & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                        Src_Conn.Execute("Delete from " & sourceTable1 & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    End If
                    ' Dest_RS was closed after the schedule copy and is reopened here on the scan
                    ' option query.
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(Dest_Conn, Dest_RS, sourceselect) Then
                        Do While Not Dest_RS.EOF
                            ' Every copied row is relabelled with TaskName, whatever task it
                            ' carried in the reader.
                            Src_Conn.Execute("Insert into " & sourceTable & "([TaskName],[Report Name],[Domain Name],[Scan Option]) " & "values(" & Quotes(TaskName) & "," & Quotes(Dest_RS("Report Name").value) & "," & Quotes(Dest_RS("Domain Name").value) & "," & Quotes(Dest_RS("Scan Option").value) & ")")
                            Err.Clear()
                            Dest_RS.MoveNext()
                            If Err.Number <> 0 Then Exit Do
                        Loop
                        Dest_RS.Close()
                    End If
                    ' The same recordset variable is reopened on the host list query after the
                    ' scan option rows are closed.
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(Dest_Conn, Dest_RS, sourceselect1) Then
                        Do While Not Dest_RS.EOF
                            Src_Conn.Execute("Insert into " & sourceTable1 & "([TaskName],[Domain Name],[Host Name]) " & "values(" & Quotes(TaskName) & "," & Quotes(Dest_RS("Domain Name").value) & "," & Quotes(Dest_RS("Host Name").value) & ")")
                            Err.Clear()
                            Dest_RS.MoveNext()
                            If Err.Number <> 0 Then Exit Do
                        Loop
                        Dest_RS.Close()
                    End If
                End If
                '-------------- Host input option setting (granular report settings)
                If IsBackup Or IsPermList Or IsSecurityReportHostList Or IsInputHostList Then
                    ' Host input settings are copied when any of IsBackup, IsPermList,
                    ' IsSecurityReportHostList or IsInputHostList is set. They follow the same
                    ' Temp versus per-task rule as the schedule table.
                    Dim HostSetting As String, sourceHostSetting As String, sourceHostSelect As String
                    If TaskType = "Temp" Then
                        HostSetting = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblReportHostInputSettings]"
                        sourceHostSetting = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblReportHostInputSettings]"
                        sourceHostSelect = "SELECT * FROM " & HostSetting & " WHERE [TaskName] = " & Quotes(TaskName)
                        Src_Conn.Execute("DELETE FROM " & sourceHostSetting, , adExecuteNoRecords)
                    Else
                        HostSetting = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblReportHostInputSettings]"
                        sourceHostSetting = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblReportHostInputSettings]"
                        sourceHostSelect = "SELECT * FROM " & HostSetting
                        Src_Conn.Execute("DELETE FROM " & sourceHostSetting & " WHERE [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    End If
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(Dest_Conn, Dest_RS, sourceHostSelect) Then
                        Do While Not Dest_RS.EOF
                            ' Unlike the schedule insert, TaskName is always written here, even
                            ' when empty. Host Input Option is quoted rather than defaulted to 0.
                            Src_Conn.Execute("INSERT INTO " & sourceHostSetting & "([TaskName], [Report Name], [Host Input Option], [Profile Name], [Profile Type]) " & "VALUES(" & Quotes(TaskName) & "," & Quotes(Dest_RS("Report Name").value) & "," & Quotes(Dest_RS("Host Input Option").value) & "," & Quotes(Dest_RS("Profile Name").value) & "," & Quotes(Dest_RS("Profile Type").value) & ")")
                            Err.Clear()
                            Dest_RS.MoveNext()
                            If Err.Number <> 0 Then Exit Do
                        Loop
                        Dest_RS.Close()
                    End If
                End If
                ' The sourceDB connection is closed inside the block where it opened; the destDB
                ' connection is closed after it.
                CloseDBConnectionEx(Src_Conn)
            End If
            CloseDBConnectionEx(Dest_Conn)
        End If
        ' References are released so no connection or recordset object is kept alive after a
        ' normal exit.
        Dest_RS = Nothing : Dest_Conn = Nothing : Src_Conn = Nothing
        Exit Sub

SaveTaskRecordsErr:
        ' Any error from a delete, insert or field read lands here. Rows inserted before the error
        ' stay in the target.
        WriteToLog(Err.Number, Err.Description, "mGlob", "SaveTaskRecords")
        ' GoTo -1 clears the active exception, which lets the Resume Next below take effect inside
        ' this handler.
        On Error GoTo -1
        On Error Resume Next
        ' With Resume Next active, a failure here does not stop the cleanup. This covers closing a
        ' recordset that is already closed or was never opened, and closing a connection that
        ' never opened, so all three cleanup calls still run.
        Dest_RS.Close()
        CloseDBConnectionEx(Src_Conn)
        CloseDBConnectionEx(Dest_Conn)
        Dest_RS = Nothing : Dest_Conn = Nothing : Src_Conn = Nothing
    End Sub
End Module
End Namespace
