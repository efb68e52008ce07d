' Migrates report schedule settings in a Jet database through late-bound ADO objects. Rows from
' the source schedule table that have both a file name and a report title are copied field by
' field into the template table. Then one default export row is added for each task/STab pair in
' tblSchedules that has no Option. The first non-null printer found in the copied rows becomes the
' printer for those default rows, so the two passes must run in this order.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler
    Private Sub UpgradeOldScheduleEntries(ByRef sGDBPath As String, ByRef sSTable As String, ByRef sTemplateSTab As String)
        Dim hConn As Object = Nothing
        Dim hRs As Object = Nothing
        Dim hRs1 As Object = Nothing
        Dim sPrinter As String = ""

        Try
        hConn = CreateObject("ADODB.Connection")
        hConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sGDBPath)
        ' ADO reports a nonzero State only when the connection is open.
        If hConn.State Then
            hRs = CreateObject("ADODB.Recordset")
            ' Cursor and lock arguments 0 and 1 give a forward-only, read-only cursor, which is
            ' enough for one pass over the rows.
            hRs.Open("Select * from " & sSTable & " where [File Name] is not null and [Report Title] is not null", hConn, 0, 1)
            If hRs.State Then
                hRs1 = CreateObject("ADODB.Recordset")
                ' The always-false filter opens the template table with no rows and pessimistic
                ' locking (2), so rows can be appended without reading existing ones.
                hRs1.Open("Select * from " & sTemplateSTab & " where 1=2", hConn, 0, 2)
                If hRs1.State Then
                    While Not hRs.EOF
                        hRs1.AddNew()
                        hRs1("TaskName") = hRs("TaskName").Value
                        ' The old Src Name column becomes Report Name in the template table.
                        hRs1("Report Name") = hRs("Src Name").Value
                        hRs1("Export") = hRs("Export").Value
                        hRs1("Export Path") = hRs("Export Path").Value
                        hRs1("Export Format") = hRs("Export Format").Value
                        hRs1("Print") = hRs("Print").Value
                        hRs1("Printer") = hRs("Printer").Value
                        hRs1("File Name") = hRs("File Name").Value
                        hRs1("Report Title") = hRs("Report Title").Value
                        hRs1("Email") = hRs("Email").Value
                        hRs1("Email Format") = hRs("Email Format").Value
                        hRs1("To Address") = hRs("To Address").Value
                        hRs1("From Address") = hRs("From Address").Value
                        hRs1("Mail Subject") = hRs("Mail Subject").Value
                        hRs1("Mail Body") = hRs("Mail Body").Value
                        hRs1("SMTP Server") = hRs("SMTP Server").Value
                        hRs1("Is Zip") = hRs("Is Zip").Value
                        hRs1("Display Name") = hRs("Display Name").Value
                        hRs1.Update()

                        ' Keeps the first non-null printer. For example, Printer values null,
                        ' "P1", "P2" leave sPrinter as "P1".
                        If ISEmpty(sPrinter) AndAlso Not IsDBNull(hRs("Printer").Value) Then
                            sPrinter = hRs("Printer").Value
                        End If
                        hRs.MoveNext()
                    End While
                    hRs1.Close()
                End If
                hRs.Close()
            End If
            ' Each distinct TaskName/STab pair with a null Option gets one row, ordered by
            ' TaskName.
            hRs.Open("Select [TaskName], [STab] from tblSchedules where [Option] is null group by [STab], [TaskName] order by [TaskName]", hConn, 0, 1)
            If hRs.State Then
                hRs1.Open("Select * from " & sTemplateSTab & " where 1=2", hConn, 0, 2)
                If hRs1.State Then
                    While Not hRs.EOF
                        hRs1.AddNew()
                        hRs1("TaskName") = hRs("TaskName").Value
                        hRs1("Report Name") = hRs("STab").Value
                        ' Default rows export HTML to the Export path and do not print.
                        hRs1("Export") = "Y"
                        hRs1("Export Path") = CurrentPath("Export", True)
                        hRs1("Export Format") = "HTML"
                        hRs1("Print") = "N"
                        hRs1("Printer") = sPrinter
                        hRs1.Update()

                        hRs.MoveNext()
                    End While
                    hRs1.Close()
                End If
                hRs.Close()
            End If
            hConn.Close()
        End If
        Finally
            If hRs1 IsNot Nothing AndAlso hRs1.State Then
                ' A nonzero EditMode means an AddNew is still pending after an exception;
                ' cancelling it lets Close run without writing a partial row.
                If hRs1.EditMode <> 0 Then hRs1.CancelUpdate()
                hRs1.Close()
            End If
            If hRs IsNot Nothing AndAlso hRs.State Then hRs.Close()
            If hConn IsNot Nothing AndAlso hConn.State Then hConn.Close()
        End Try
        hRs = Nothing
        hRs1 = Nothing
        hConn = Nothing
    End Sub


End Class
