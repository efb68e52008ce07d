' Copies scheduled-report settings from a source table into a target table over an ADO connection,
' then adds one default export row for each task and report pair found in a schedules table. Only
' source rows with both a File Name and a Report Title are copied, column by column, with Src Name
' stored as Report Name. A printer taken from the copied rows is reused for the default rows.
' Errors are logged, and the Finally block cancels any unfinished new row and closes whatever is
' still open.
Imports NTFSSecurityManagementSuiteCommon
Partial Public Class DataHandler
    Private Sub MoveScheduledReportsToNewTableSQL(ByRef strAccessConnection As String, ByRef strSourceTable As String, ByRef strTargetTable As String, ByVal strCheckTable As String)
        Dim lclCon As Object = Nothing
        Dim lclRS As Object = Nothing
        Dim lclRS1 As Object = Nothing
        Dim strPrinter As String = ""
        Try
            ' If the connection cannot be opened, the method returns without logging anything.
            If Not mGlob.OpenDBConnectionEx(lclCon, strAccessConnection) Then Exit Sub
            If lclCon.State Then
                mGlob.OpenRecordsetEx(lclCon, lclRS, "Select * from " & strSourceTable & " where [File Name] is not null and [Report Title] is not null")
                If lclRS.State Then
                    ' The condition 1=2 matches no rows, so this opens an empty recordset with the
                    ' target's columns that new rows can be added to.
                    mGlob.OpenRecordsetEx(lclCon, lclRS1, "Select * from " & strTargetTable & " where 1=2")
                    If lclRS1.State Then
                        While Not lclRS.EOF
                            lclRS1.AddNew()
                            lclRS1("TaskName") = lclRS("TaskName").value
                            lclRS1("Report Name") = lclRS("Src Name").value
                            lclRS1("Export") = lclRS("Export").value
                            lclRS1("Export Path") = lclRS("Export Path").value
                            lclRS1("Export Format") = lclRS("Export Format").value
                            lclRS1("Print") = lclRS("Print").value
                            lclRS1("Printer") = lclRS("Printer").value
                            lclRS1("File Name") = lclRS("File Name").value
                            lclRS1("Report Title") = lclRS("Report Title").value
                            lclRS1("Email") = lclRS("Email").value
                            lclRS1("Email Format") = lclRS("Email Format").value
                            lclRS1("To Address") = lclRS("To Address").value
                            lclRS1("From Address") = lclRS("From Address").value
                            lclRS1("Mail Subject") = lclRS("Mail Subject").value
                            lclRS1("Mail Body") = lclRS("Mail Body").value
                            lclRS1("SMTP Server") = lclRS("SMTP Server").value
                            lclRS1("Is Zip") = lclRS("Is Zip").value
                            lclRS1("Display Name") = lclRS("Display Name").value
                            lclRS1.Update()
                            ' The printer is kept only while strPrinter is still empty, so the
                            ' first non-null Printer value wins.
                            If mGlob.ISEmpty(strPrinter) AndAlso Not IsDBNull(lclRS("Printer").value) Then strPrinter = lclRS("Printer").value
                            lclRS.MoveNext()
                        End While
                        lclRS1.Close()
                    End If
                    lclRS.Close()
                End If
                ' The contents of strCheckTable are put in front of tblSchedules to form the table
                ' name. Grouping gives one row per distinct STab and TaskName pair among schedules
                ' whose Option is null. This step still runs if the first source query did not
                ' open.
                mGlob.OpenRecordsetEx(lclCon, lclRS, "Select [TaskName], [STab] from [" & strCheckTable & "tblSchedules] where [Option] is null group by [STab], [TaskName] order by [TaskName]")
                If lclRS.State Then
                    ' lclRS1 may still be Nothing if the first target recordset was never created.
                    ' The Open arguments 0 and 2 are the ADO forward-only cursor and pessimistic
                    ' lock.
                    If lclRS1 Is Nothing Then lclRS1 = CreateObject("ADODB.Recordset")
                    lclRS1.Open("Select * from " & strTargetTable & " where 1=2", lclCon, 0, 2)
                    If lclRS1.State Then
                        While Not lclRS.EOF
                            lclRS1.AddNew()
                            lclRS1("TaskName") = lclRS("TaskName").Value
                            lclRS1("Report Name") = lclRS("STab").Value
                            lclRS1("Export") = "Y"
                            lclRS1("Export Path") = mGlob.CurrentPath("Export", True)
                            lclRS1("Export Format") = "HTML"
                            lclRS1("Print") = "N"
                            lclRS1("Printer") = strPrinter
                            lclRS1.Update()
                            lclRS.MoveNext()
                        End While
                        lclRS1.Close()
                    End If
                    lclRS.Close()
                End If
                lclCon.Close()
            End If
            ' Finally still runs after this, but its State checks skip the objects that are
            ' already closed.
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, MODULE_NAME, "MoveScheduledReportsToNewTableSQL")
        Finally
            If lclRS IsNot Nothing AndAlso lclRS.State Then lclRS.Close()
            If lclRS1 IsNot Nothing AndAlso lclRS1.State Then
                ' A nonzero EditMode means an AddNew was interrupted by an error, so it is
                ' cancelled before Close.
                If lclRS1.EditMode <> 0 Then lclRS1.CancelUpdate()
                lclRS1.Close()
            End If
            If lclCon IsNot Nothing AndAlso lclCon.State Then lclCon.Close()
            lclRS = Nothing
            lclRS1 = Nothing
            lclCon = Nothing
        End Try
    End Sub
End Class
