' Copies scheduled-report export settings from rows of one SQL table back into that same table,
' tagging each copy with a task name. The table is named from
' ADConnectionManager.GetSQLTablesName() followed by "InfotblScheduledReports". The single method
' opens two connections, starts a transaction on the second, deletes rows, then reads rows through
' that same connection. It inserts one row per record read and commits. A shared cleanup block at
' L0 runs on both the normal and error paths: it rolls back any open transaction and closes the
' recordset and both connections.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient
Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "Backup Restore"

    ''' <summary>
    ''' placer picks which delete and select pair runs. PreRestoreDB opens SourceDB and
    ''' PostRestoreDB opens DomainCN. IsSchedule and whether TaskName is empty together pick one of
    ''' four insert column lists.
    ''' </summary>
    Private Sub MoveExportInfoForTask(ByRef placer As String, ByRef PreRestoreDB As String, ByRef PostRestoreDB As String, ByRef IsSchedule As Boolean, ByVal DispName As String, ByVal ReportPath As String, Optional ByRef TaskName As String = "")
        ' Any failure jumps to L1, which logs it and returns without raising it. The target changes
        ' are rolled back, so the target keeps the rows it had before the call.
        On Error GoTo L1

        ' These are declared As Object, so BeginTrans, Execute, EOF, Fields and MoveNext are
        ' resolved at run time. A misspelt member fails only when that line runs, which jumps to
        ' L1.
        Dim DomainCN As Object = Nothing
        Dim DomainRS As Object = Nothing
        Dim SourceDB As Object = Nothing
        ' InTrans is True only between BeginTrans and CommitTrans. L0 reads it to decide whether
        ' the changes must be rolled back.
        Dim Postbool, Prebool, Domainbool, InTrans As Boolean
        Dim PreRestoreDBTName, PostRestoreDBTName As String
        Dim QryStr, Addd As String
        Dim ADQuery As String
        Domainbool = False
        Prebool = False
        Postbool = False

        Addd = String.Empty
        PreRestoreDBTName = String.Empty
        PostRestoreDBTName = String.Empty
        ADQuery = String.Empty
        'Opens the database connection for External Domain database
        Postbool = OpenDBConnectionEx(SourceDB, PreRestoreDB)
        ' Postbool holds the SourceDB result and Prebool the DomainCN result. Both must be True
        ' before any row is touched.
        Prebool = OpenDBConnectionEx(DomainCN, PostRestoreDB)
        ' If only SourceDB opens, no transaction starts and nothing is changed. If either open
        ' fails, L0 still closes whichever object was assigned.
        If Postbool = True Then
            If Prebool = True Then
                ' The delete and all the inserts share this transaction, so they are committed
                ' together or rolled back together.
                DomainCN.BeginTrans()
                InTrans = True
                ' Only the exact value "Temp" takes this branch; any other placer, including an
                ' empty one, takes the Else branch.
                If placer = "Temp" Then
                    Addd = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduledReports]"
                    PreRestoreDBTName = Addd
                    ADQuery = "Select * from " & Addd & " Where [TaskName] = " & Quotes(TaskName)
                    ' Removes every row of the table, not just the rows of TaskName. This runs
                    ' before the select in ADQuery is opened.
                    DomainCN.Execute("Delete from " & PreRestoreDBTName, , adExecuteNoRecords)

                Else
                    ' Here the select covers the whole table, while the delete only removes the
                    ' rows of TaskName.
                    Addd = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduledReports]"
                    PreRestoreDBTName = Addd
                    ADQuery = "Select * from " & Addd
                    DomainCN.Execute("Delete from " & PreRestoreDBTName & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                End If

                ' Both names give the same SQL database and table, so the rows are read through the
                ' target connection: a read on the source connection would wait on the locks of the
                ' open transaction.
                Domainbool = OpenRecordsetEx(DomainCN, DomainRS, ADQuery)
                ' If the select cannot be opened, no rows are inserted, but the delete above is
                ' still committed at the end.
                If Domainbool = True Then
                    Do While Not DomainRS.EOF()
                        ' With IsSchedule True, [File Name] and [Report Title] are left out. That
                        ' gives 16 columns with TaskName or 15 without.
                        If IsSchedule Then
                            If Not ISEmpty(TaskName) Then
                                ' Fields read with .ToString are turned into text before Quotes
                                ' wraps them, so a DBNull field becomes an empty string. The
                                ' others pass their raw value to Quotes.
                                DomainCN.Execute("Insert into " & PreRestoreDBTName & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(TaskName) & "," & Quotes(DomainRS.Fields("Report Name").value) & "," & Quotes(DomainRS.Fields("Export").value) & "," & Quotes(DomainRS.Fields("Export Path").value) & "," & Quotes(DomainRS.Fields("Export Format").value) & "," & Quotes(DomainRS.Fields("Print").value) & "," & Quotes(DomainRS.Fields("Printer").value) & "," & Quotes(DomainRS.Fields("Email").value.ToString) & "," & Quotes(DomainRS.Fields("Email Format").value.ToString) & "," & Quotes(DomainRS.Fields("To Address").value.ToString) & "," & Quotes(DomainRS.Fields("From Address").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Subject").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Body").value.ToString) & "," & Quotes(DomainRS.Fields("SMTP Server").value.ToString) & "," & Quotes(DomainRS.Fields("Is Zip").value.ToString) & "," & Quotes(DomainRS.Fields("Display Name").value) & ")")
                            Else
                                DomainCN.Execute("Insert into " & PreRestoreDBTName & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name] ) values(" & Quotes(DomainRS.Fields("Report Name").value) & "," & Quotes(DomainRS.Fields("Export").value) & "," & Quotes(DomainRS.Fields("Export Path").value) & "," & Quotes(DomainRS.Fields("Export Format").value) & "," & Quotes(DomainRS.Fields("Print").value) & "," & Quotes(DomainRS.Fields("Printer").value) & "," & Quotes(DomainRS.Fields("Email").value.ToString) & "," & Quotes(DomainRS.Fields("Email Format").value.ToString) & "," & Quotes(DomainRS.Fields("To Address").value.ToString) & "," & Quotes(DomainRS.Fields("From Address").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Subject").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Body").value.ToString) & "," & Quotes(DomainRS.Fields("SMTP Server").value.ToString) & "," & Quotes(DomainRS.Fields("Is Zip").value.ToString) & "," & Quotes(DomainRS.Fields("Display Name").value.ToString) & ")")
                            End If
                        Else

                            ' Example: placer "Other", TaskName "Weekly", IsSchedule False, and a
                            ' table of 3 rows with 1 tagged Weekly. The delete removes that row,
                            ' the recordset opened afterwards holds the 2 remaining rows, and each
                            ' one read yields an 18-column insert tagged Weekly.
                            If Not ISEmpty(TaskName) Then
                                '[TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]
                                QryStr = "Insert into " & PreRestoreDBTName & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(TaskName) & "," & Quotes(DomainRS.Fields("Report Name").value) & "," & Quotes(DomainRS.Fields("Export").value) & "," & Quotes(DomainRS.Fields("Export Path").value) & "," & Quotes(DomainRS.Fields("Export Format").value) & "," & Quotes(DomainRS.Fields("Print").value) & "," & Quotes(DomainRS.Fields("Printer").value) & "," & Quotes(DomainRS.Fields("File Name").value) & "," & Quotes(DomainRS.Fields("Report Title").value) & "," & Quotes(DomainRS.Fields("Email").value.ToString) & "," & Quotes(DomainRS.Fields("Email Format").value.ToString) & "," & Quotes(DomainRS.Fields("To Address").value.ToString) & "," & Quotes(DomainRS.Fields("From Address").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Subject").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Body").value.ToString) & "," & Quotes(DomainRS.Fields("SMTP Server").value.ToString) & "," & Quotes(DomainRS.Fields("Is Zip").value.ToString) & "," & Quotes(DomainRS.Fields("Display Name").value.ToString) & ")"
                                DomainCN.Execute("Insert into " & PreRestoreDBTName & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(TaskName) & "," & Quotes(DomainRS.Fields("Report Name").value) & "," & Quotes(DomainRS.Fields("Export").value) & "," & Quotes(DomainRS.Fields("Export Path").value) & "," & Quotes(DomainRS.Fields("Export Format").value) & "," & Quotes(DomainRS.Fields("Print").value) & "," & Quotes(DomainRS.Fields("Printer").value) & "," & Quotes(DomainRS.Fields("File Name").value) & "," & Quotes(DomainRS.Fields("Report Title").value) & "," & Quotes(DomainRS.Fields("Email").value.ToString) & "," & Quotes(DomainRS.Fields("Email Format").value.ToString) & "," & Quotes(DomainRS.Fields("To Address").value.ToString) & "," & Quotes(DomainRS.Fields("From Address").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Subject").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Body").value.ToString) & "," & Quotes(DomainRS.Fields("SMTP Server").value.ToString) & "," & Quotes(DomainRS.Fields("Is Zip").value.ToString) & "," & Quotes(DomainRS.Fields("Display Name").value.ToString) & ")")
                            Else
                                ' Without a task name, the [TaskName] column is omitted and gets
                                ' whatever the table supplies for it. The 17 remaining columns are
                                ' copied from the current record.
                                DomainCN.Execute("Insert into " & PreRestoreDBTName & "([Report Name],[Export],[Export Path],[Export Format],[Print],[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address],[From Address],[Mail Subject],[Mail Body],[SMTP Server],[Is Zip],[Display Name]) values(" & Quotes(DomainRS.Fields("Report Name").value) & "," & Quotes(DomainRS.Fields("Export").value) & "," & Quotes(DomainRS.Fields("Export Path").value) & "," & Quotes(DomainRS.Fields("Export Format").value) & "," & Quotes(DomainRS.Fields("Print").value) & "," & Quotes(DomainRS.Fields("Printer").value) & "," & Quotes(DomainRS.Fields("File Name").value) & "," & Quotes(DomainRS.Fields("Report Title").value.ToString) & "," & Quotes(DomainRS.Fields("Email").value.ToString) & "," & Quotes(DomainRS.Fields("Email Format").value.ToString) & "," & Quotes(DomainRS.Fields("To Address").value.ToString) & "," & Quotes(DomainRS.Fields("From Address").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Subject").value.ToString) & "," & Quotes(DomainRS.Fields("Mail Body").value.ToString) & "," & Quotes(DomainRS.Fields("SMTP Server").value.ToString) & "," & Quotes(DomainRS.Fields("Is Zip").value.ToString) & "," & Quotes(DomainRS.Fields("Display Name").value.ToString) & ")")
                            End If
                        End If
                        ' Without MoveNext, EOF never turns True and the loop repeats the same
                        ' insert endlessly.
                        DomainRS.MoveNext()
                    Loop
                    CloseRecordsetEx(DomainRS)
                End If
                'Closes the database connections
                CloseDBConnectionEx(SourceDB)
                ' A failure in CommitTrans jumps to L1 while InTrans is still True, so L0 then
                ' attempts a rollback.
                DomainCN.CommitTrans()
                InTrans = False

            End If
            CloseDBConnectionEx(DomainCN)
        End If
L0:
        ' Reached both by falling through after a normal run and by Resume L0 after an error.
        If InTrans Then
            ' InTrans is cleared before RollbackTrans. If the rollback raises, On Error GoTo L1 is
            ' active again after Resume, and the second pass through L0 skips the rollback instead
            ' of looping.
            InTrans = False
            DomainCN.RollbackTrans()
        End If
        ' Each object is closed only if it is still referenced. On the error path this releases
        ' whatever was opened before the failure.
        If Not DomainRS Is Nothing Then
            CloseRecordsetEx(DomainRS)
        End If
        If Not SourceDB Is Nothing Then
            CloseDBConnectionEx(SourceDB)
        End If
        If Not DomainCN Is Nothing Then
            CloseDBConnectionEx(DomainCN)
        End If
        Exit Sub
L1:
        ' Logs the error number and text under the module name "mGlob" and the name
        ' "MoveExportInfoOfReportsForTaskSQL", which differs from this method's own name. Callers
        ' get no error and no return value, so they cannot tell that the copy failed.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfReportsForTaskSQL")
        ' Resume clears the error state and sends control back to the cleanup at L0, so the method
        ' always leaves through Exit Sub.
        Resume L0
    End Sub

#End Region
End Module
End Namespace
