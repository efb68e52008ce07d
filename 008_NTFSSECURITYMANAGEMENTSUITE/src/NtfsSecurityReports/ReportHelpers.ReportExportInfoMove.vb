' Copies scheduled-report output settings (export, print and email fields) from
' tblScheduledReports in one database to the same table in another database, with each database
' opened from a server argument. Copying happens only when the back end is MS Access. The routine
' opens both connections and starts a transaction on the target. It then deletes the target rows
' that will be replaced, reads the source rows once and inserts each one with a column set chosen
' by two flags. The delete and the inserts are committed together. A runtime error is logged and
' rolled back, and one shared cleanup block closes the objects on both the normal and the error
' path.
Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Public Methods"
    ''' <summary>
    ''' OldServer is the source and NewServer the target. OldDb only selects which side is filtered
    ''' by ReportName, ISAllReports selects the column set, and ReportName supplies the TaskName
    ''' stamped on every inserted row. None of the ByRef arguments are assigned in the body.
    ''' </summary>
    Private Sub MoveExportInfoOfReportsForTask(ByRef OldDb As String, ByRef OldServer As String, ByRef NewServer As String, ByRef ISAllReports As Boolean, Optional ByRef ReportName As String = "")

        ' Any runtime error jumps to Err_Trap, which logs it, rolls back what was already deleted or
        ' inserted in the target and resumes at the cleanup. Nothing is raised to the caller.
        On Error GoTo Err_Trap

        ' These three references stay Nothing unless the MS Access branch creates them, and the
        ' cleanup block relies on that to decide what to close.
        Dim oDbConnection As Object = Nothing
        Dim oDbConnection_New As Object = Nothing
        Dim rs_Users As Object = Nothing
        Dim strTable, strTable_New As String
        Dim strSQL As String
        strTable = String.Empty
        strTable_New = String.Empty
        strSQL = String.Empty
        ' bInTrans is True only between BeginTrans and CommitTrans. Err_Trap reads it to decide
        ' whether a rollback is needed.
        Dim bOpen, bOpen_new, bOpen_Rec, bInTrans As Boolean
        bOpen = False
        bOpen_new = False
        bOpen_Rec = False
        ' For any other back end nothing is created and every flag stays False. The method then
        ' skips straight to cleanup, where all references are Nothing and nothing is closed or
        ' logged.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            oDbConnection = CreateObject("ADODB.Connection")
            oDbConnection_New = CreateObject("ADODB.Connection")
            rs_Users = CreateObject("ADODB.Recordset")
            ' Both connections are opened before either flag is tested. If the source fails to
            ' open, a target that did open is still closed by the cleanup block.
            bOpen = OpenConnection(oDbConnection, OldServer)
            bOpen_new = OpenConnection(oDbConnection_New, NewServer)
        End If

        If bOpen Then
            If bOpen_new Then
                ' The transaction covers only the target connection, because the source is only
                ' read. The delete and every insert share this transaction, so a failed insert
                ' lets Err_Trap restore the deleted rows.
                oDbConnection_New.BeginTrans()
                bInTrans = True
                ' When OldDb is "Temp", the source is filtered and the target is wiped. For
                ' example, with ReportName "Nightly", only the source rows whose TaskName matches
                ' are read, and every row of the target table is deleted first.
                If OldDb = "Temp" Then
                    strTable = "tblScheduledReports"
                    strTable_New = strTable
                    strSQL = "Select * from " & strTable & " Where [TaskName] = " & Quotes(ReportName)
                    ' This statement has no Where clause, so the whole target table is emptied,
                    ' not just rows for this task.
                    oDbConnection_New.Execute("Delete from " & strTable_New, , adExecuteNoRecords)
                Else
                    strTable = "tblScheduledReports"
                    strTable_New = strTable
                    ' In every other case, every source row is read, but only the target rows
                    ' whose TaskName matches ReportName are removed.
                    strSQL = "Select * from " & strTable
                    ' Worked case: with OldDb "Main" and ReportName "Nightly", the target keeps
                    ' its other tasks and loses only its "Nightly" rows. Then every source row is
                    ' inserted, each stamped with TaskName "Nightly" by the branches below.
                    oDbConnection_New.Execute("Delete from " & strTable_New & " Where [TaskName] =" & Quotes(ReportName), , adExecuteNoRecords)
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' A forward-only, read-only cursor is enough because the loop makes a single
                    ' pass with MoveNext and never writes through the recordset.
                    bOpen_Rec = OpenRecordSet(rs_Users, strSQL, oDbConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                End If

                ' If the recordset does not open, the loop is skipped but the commit below still
                ' runs, so the delete becomes permanent with no rows inserted.
                If bOpen_Rec Then

                    ' Loop for transfer of the data
                    Do While Not rs_Users.EOF
                        ' ISAllReports True inserts 15 source columns, without File Name and
                        ' Report Title. False inserts 17 source columns, including those two. A
                        ' non-empty ReportName adds TaskName as one more column in either case.
                        If ISAllReports Then
                            ' When ReportName is not empty, every inserted row gets TaskName set
                            ' to ReportName, whatever TaskName the source row had. Otherwise
                            ' TaskName is left out of the insert entirely.
                            If Not ISEmpty(ReportName) Then
                                ' Values are matched to columns by position, so the column list
                                ' and the value list must be changed together. Every value goes
                                ' through Quotes before being concatenated into the SQL text.
                                oDbConnection_New.Execute("Insert into " & strTable_New & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print]," & _
                                                                                                                       "[Printer],[Email],[Email Format],[To Address]," & _
                                                                                                                       "[From Address],[Mail Subject],[Mail Body]," & _
                                                                                                                       "[SMTP Server],[Is Zip],[Display Name] ) values(" & _
                                                                                                                       Quotes(ReportName) + "," & _
                                                                                                                       Quotes(rs_Users("Report Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Path").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Format").value) + "," & _
                                                                                                                       Quotes(rs_Users("Print").value) + "," & _
                                                                                                                       Quotes(rs_Users("Printer").value) + "," & _
                                                                                                                       Quotes(rs_Users("Email").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Email Format").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("To Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("From Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Subject").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Body").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("SMTP Server").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Is Zip").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Display Name").value.ToString()) + ")")
                            Else
                                ' Same 15 columns as above, with TaskName omitted, because
                                ' ReportName is empty here.
                                oDbConnection_New.Execute("Insert into " & strTable_New & "([Report Name],[Export],[Export Path],[Export Format],[Print]," & _
                                                                                                                       "[Printer],[Email],[Email Format],[To Address]," & _
                                                                                                                       "[From Address],[Mail Subject],[Mail Body]," & _
                                                                                                                       "[SMTP Server],[Is Zip],[Display Name] ) values(" & _
                                                                                                                       Quotes(rs_Users("Report Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Path").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Format").value) + "," & _
                                                                                                                       Quotes(rs_Users("Print").value) + "," & _
                                                                                                                       Quotes(rs_Users("Printer").value) + "," & _
                                                                                                                       Quotes(rs_Users("Email").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Email Format").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("To Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("From Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Subject").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Body").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("SMTP Server").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Is Zip").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Display Name").value.ToString()) + ")")
                            End If

                        Else
                            ' Same TaskName rule as the ISAllReports branch, applied to the wider
                            ' column set that includes File Name and Report Title.
                            If Not ISEmpty(ReportName) Then
                                ' Here there are 18 columns: TaskName taken from ReportName, then
                                ' the 17 source fields in the order listed.
                                oDbConnection_New.Execute("Insert into " & strTable_New & "([TaskName],[Report Name],[Export],[Export Path],[Export Format],[Print]," & _
                                                                                                                       "[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address]," & _
                                                                                                                       "[From Address],[Mail Subject],[Mail Body]," & _
                                                                                                                       "[SMTP Server],[Is Zip],[Display Name]) values(" & _
                                                                                                                       Quotes(ReportName) + "," & _
                                                                                                                       Quotes(rs_Users("Report Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Path").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Format").value) + "," & _
                                                                                                                       Quotes(rs_Users("Print").value) + "," & _
                                                                                                                       Quotes(rs_Users("Printer").value) + "," & _
                                                                                                                       Quotes(rs_Users("File Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Report Title").value) + "," & _
                                                                                                                       Quotes(rs_Users("Email").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Email Format").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("To Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("From Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Subject").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Body").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("SMTP Server").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Is Zip").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Display Name").value.ToString()) + ")")
                            Else
                                ' The 17 source fields without TaskName. Their order must match
                                ' the column list exactly.
                                oDbConnection_New.Execute("Insert into " & strTable_New & "([Report Name],[Export],[Export Path],[Export Format],[Print]," & _
                                                                                                                       "[Printer],[File Name],[Report Title],[Email],[Email Format],[To Address]," & _
                                                                                                                       "[From Address],[Mail Subject],[Mail Body]," & _
                                                                                                                       "[SMTP Server],[Is Zip],[Display Name]) values(" & _
                                                                                                                       Quotes(rs_Users("Report Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Path").value) + "," & _
                                                                                                                       Quotes(rs_Users("Export Format").value) + "," & _
                                                                                                                       Quotes(rs_Users("Print").value) + "," & _
                                                                                                                       Quotes(rs_Users("Printer").value) + "," & _
                                                                                                                       Quotes(rs_Users("File Name").value) + "," & _
                                                                                                                       Quotes(rs_Users("Report Title").value) + "," & _
                                                                                                                       Quotes(rs_Users("Email").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Email Format").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("To Address").value) + "," & _
                                                                                                                       Quotes(rs_Users("From Address").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Subject").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Mail Body").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("SMTP Server").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Is Zip").value.ToString()) + "," & _
                                                                                                                       Quotes(rs_Users("Display Name").value.ToString()) + ")")
                            End If

                        End If

                        ' Each pass must reach MoveNext or the EOF test never becomes True. An
                        ' error in an insert leaves the loop through Err_Trap instead.
                        rs_Users.MoveNext()
                    Loop
                    ' The recordset is closed before the commit. The cleanup block may call
                    ' CloseRecordset on it again, since the reference is not cleared.
                    Call CloseRecordset(rs_Users, True)
                End If
                ' Makes the target delete and all inserts permanent in one step. Until this point,
                ' a failure leaves the target as it was before the call.
                oDbConnection_New.CommitTrans()
                ' Clearing the flag right after the commit keeps Err_Trap from attempting a
                ' rollback if a later close call raises an error.
                bInTrans = False
                ' The source connection is closed here only on the path where the target also
                ' opened. On other paths the cleanup block closes it.
                Call CloseConnection(oDbConnection)
            End If
            ' Runs whether or not the target opened, once the source opened.
            Call CloseConnection(oDbConnection_New)
        End If
' Reached both by falling through after normal completion and by Resume from Err_Trap. Every
' object that was created therefore receives a close call on either path, even if it was already
' closed above.
Err_Handler:
        ' A non-Nothing reference only means the object was created, not that it was opened, so
        ' the close helpers can receive unopened objects.
        If rs_Users IsNot Nothing Then
            Call CloseRecordset(rs_Users, True)
        End If

        If oDbConnection IsNot Nothing Then
            Call CloseConnection(oDbConnection)
        End If
        If oDbConnection_New IsNot Nothing Then
            Call CloseConnection(oDbConnection_New)
        End If

        ' Exit Sub keeps the normal flow from running into the error block below.
        Exit Sub

' Logs the error number and description under the label "mGlob" together with this routine's name,
' so log entries can be traced back here.
Err_Trap:
        ' If the procedure generates an error
        Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveExportInfoOfReportsForTask")
        ' A rollback is attempted only while a transaction is open. It discards the target delete
        ' and any inserts made before the failure, which leaves the target table as it was.
        If bInTrans Then
            bInTrans = False
            oDbConnection_New.RollbackTrans()
        End If

        ' Resume clears the error and continues at the shared cleanup. The caller gets no return
        ' value or flag, so the log entry is the only trace of a failed copy.
        Resume Err_Handler
    End Sub
#End Region

End Module
End Namespace
