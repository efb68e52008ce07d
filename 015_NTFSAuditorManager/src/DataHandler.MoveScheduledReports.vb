' Copies scheduled-report settings into a reports table over one ADO connection, in two passes.
' The first pass copies each source row that has both a file name and a report title, and
' remembers the first non-null printer it sees. The second pass adds one row per distinct task and
' tab pair from a schedules table, using fixed export defaults and that remembered printer, so it
' has to run after the first pass. Errors are logged, and the Finally block closes whatever is
' still open.
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class DataHandler

    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Manager-DataHandler"

    ''' <summary>
    ''' nFlg is inserted into the schedules table name, between the prefix from
    ''' ADConnectionManager.GetSQLTablesName and "tblSchedules".
    ''' </summary>
    Private Sub MoveScheduledReportsToNewTableSQL(ByRef sADDBConnStr As String, ByRef sSrcInvAccessTable As String, ByRef sReportsTable As String, ByVal nFlg As String)

        Dim oADConn As Object, oSrcRecordSet As Object, oDestRecordSet As Object
        Dim sPrinterName As String

        oADConn = Nothing
        oDestRecordSet = Nothing
        oSrcRecordSet = Nothing
        sPrinterName = ""

        Try

            ' On a failed open the method returns at once, with nothing logged here, though the
            ' Finally block still runs.
            If Not mGlob.OpenDBConnectionEx(oADConn, sADDBConnStr) Then Exit Sub

            If oADConn.State Then

                mGlob.OpenRecordsetEx(oADConn, oSrcRecordSet, "Select * from " & sSrcInvAccessTable & " where [File Name] is not null and [Report Title] is not null")

                If oSrcRecordSet.State Then

                    ' The condition 1=2 matches no rows, so the recordset opens empty and is used
                    ' only to append new rows.
                    mGlob.OpenRecordsetEx(oADConn, oDestRecordSet, "Select * from " & sReportsTable & " where 1=2")

                    If oDestRecordSet.State Then

                        Do While Not oSrcRecordSet.EOF

                            oDestRecordSet.AddNew()

                            oDestRecordSet("TaskName") = oSrcRecordSet("TaskName").value
                            ' The source column "Src Name" becomes "Report Name", while the other
                            ' columns copy across under the same names.
                            oDestRecordSet("Report Name") = oSrcRecordSet("Src Name").value
                            oDestRecordSet("Export") = oSrcRecordSet("Export").value
                            oDestRecordSet("Export Path") = oSrcRecordSet("Export Path").value
                            oDestRecordSet("Export Format") = oSrcRecordSet("Export Format").value
                            oDestRecordSet("Print") = oSrcRecordSet("Print").value
                            oDestRecordSet("Printer") = oSrcRecordSet("Printer").value
                            oDestRecordSet("File Name") = oSrcRecordSet("File Name").value
                            oDestRecordSet("Report Title") = oSrcRecordSet("Report Title").value
                            oDestRecordSet("Email") = oSrcRecordSet("Email").value
                            oDestRecordSet("Email Format") = oSrcRecordSet("Email Format").value
                            oDestRecordSet("To Address") = oSrcRecordSet("To Address").value
                            oDestRecordSet("From Address") = oSrcRecordSet("From Address").value
                            oDestRecordSet("Mail Subject") = oSrcRecordSet("Mail Subject").value
                            oDestRecordSet("Mail Body") = oSrcRecordSet("Mail Body").value
                            oDestRecordSet("SMTP Server") = oSrcRecordSet("SMTP Server").value
                            oDestRecordSet("Is Zip") = oSrcRecordSet("Is Zip").value
                            oDestRecordSet("Display Name") = oSrcRecordSet("Display Name").value

                            oDestRecordSet.Update()

                            ' Only the first non-null Printer is kept, because once sPrinterName
                            ' is set the ISEmpty test skips every later row.
                            If ISEmpty(sPrinterName) AndAlso Not IsDBNull(oSrcRecordSet("Printer").value) Then sPrinterName = oSrcRecordSet("Printer").value

                            oSrcRecordSet.MoveNext()

                        Loop

                        oDestRecordSet.Close()

                    End If

                    oSrcRecordSet.Close()

                End If

                ' Grouping on STab and TaskName yields one row per distinct pair, taken only from
                ' schedules whose Option is null.
                mGlob.OpenRecordsetEx(oADConn, oSrcRecordSet, "Select [TaskName], [STab] from [" & ADConnectionManager.GetSQLTablesName() & nFlg & "tblSchedules] where [Option] is null group by [STab], [TaskName] order by [TaskName]")

                If oSrcRecordSet.State Then

                    ' The destination object is normally left over from the first pass, so a new
                    ' one is created only when that pass never assigned it. It is then reopened
                    ' with CursorType 0 and LockType 2.
                    If oDestRecordSet Is Nothing Then oDestRecordSet = CreateObject("ADODB.Recordset")
                    oDestRecordSet.Open("Select * from " & sReportsTable & " where 1=2", oADConn, 0, 2)

                    If oDestRecordSet.State Then

                        Do While Not oSrcRecordSet.EOF

                            oDestRecordSet.AddNew()

                            oDestRecordSet("TaskName") = oSrcRecordSet("TaskName").Value
                            oDestRecordSet("Report Name") = oSrcRecordSet("STab").Value
                            ' For example, a schedule row with TaskName "Daily" and STab "Users"
                            ' becomes a report named "Users" under task "Daily", with Export "Y",
                            ' format HTML and Print "N". Its printer is the one found in the first
                            ' pass, or "" if none was found.
                            oDestRecordSet("Export") = "Y"
                            oDestRecordSet("Export Path") = mGlob.CurrentPath("Export", True)
                            oDestRecordSet("Export Format") = "HTML"
                            oDestRecordSet("Print") = "N"
                            oDestRecordSet("Printer") = sPrinterName

                            oDestRecordSet.Update()

                            oSrcRecordSet.MoveNext()

                        Loop

                        oDestRecordSet.Close()

                    End If

                    oSrcRecordSet.Close()

                End If

                oADConn.Close()

            End If

        Catch ex As Exception

            ' Any exception in either pass ends both loops, and the rows already updated stay
            ' written.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MoveScheduledReportsToNewTableSQL")

        Finally

            If oSrcRecordSet IsNot Nothing AndAlso oSrcRecordSet.State Then oSrcRecordSet.Close()
            If oDestRecordSet IsNot Nothing AndAlso oDestRecordSet.State Then
                ' A nonzero EditMode means an AddNew is still pending from an exception partway
                ' through a row, so that partial row is discarded before closing.
                If oDestRecordSet.EditMode <> 0 Then oDestRecordSet.CancelUpdate()
                oDestRecordSet.Close()
            End If
            If oADConn IsNot Nothing AndAlso oADConn.State Then oADConn.Close()

            oSrcRecordSet = Nothing
            oDestRecordSet = Nothing
            oADConn = Nothing

        End Try

    End Sub

End Class
