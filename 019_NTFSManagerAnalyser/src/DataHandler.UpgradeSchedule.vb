' Migrates schedule data in an Access report database by appending rows to the table named in
' strTable. It first copies each row of the strTab table that has both a file name and a report
' title, taking the report name from its Src Name column. It then adds one row per distinct
' TaskName/STab pair in tblSchedules whose Option is null, with fixed HTML export defaults. Both
' passes run on one connection and reuse the same two recordset objects, each closed before being
' reopened.
Partial Public Class DataHandler

#Region "Methods"

    Private Sub UpgradeSchedule(ByRef strReportsFileName As String, ByRef strTab As String, ByRef strTable As String)

        Dim oConn As Object = Nothing
        Dim oRst2 As Object
        Dim oRst As Object = Nothing
        oRst2 = Nothing

        Dim strSQL As String = ""

        'Open the connection 

        oConn = CreateObject("ADODB.Connection")
        ' The Jet 4.0 OLE DB provider opens strReportsFileName as an Access database file.
        oConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strReportsFileName)

        ' A nonzero State means the connection opened; otherwise no copying is attempted.
        If (oConn.State) Then

            'Open the Master table 

            oRst = CreateObject("ADODB.Recordset")
            ' Cursor 0 with lock 1 is a forward-only, read-only scan, enough for one pass with
            ' MoveNext.
            oRst.Open("Select * from " & strTab & " where [File Name] is not null and [Report Title] is not null", oConn, 0, 1)

            If (oRst.State) Then

                'Open the Child table 

                oRst2 = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, giving an empty recordset with the child
                ' table's columns for AddNew; lock type 2 permits the inserts.
                oRst2.Open("Select * from " & strTable & " where 1=2", oConn, 0, 2)

                If (oRst2.State) Then

                    Do While (Not oRst.EOF)

                        'Add the Parameter 

                        oRst2.AddNew()
                        oRst2.Item("TaskName") = oRst.Item("TaskName").value
                        oRst2.Item("Report Name") = oRst.Item("Src Name").value
                        oRst2.Item("Export") = oRst.Item("Export").value
                        oRst2.Item("Export Path") = oRst.Item("Export Path").value
                        oRst2.Item("Export Format") = oRst.Item("Export Format").value
                        oRst2.Item("File Name") = oRst.Item("File Name").value
                        oRst2.Item("Report Title") = oRst.Item("Report Title").value
                        oRst2.Update()

                        oRst.MoveNext()

                    Loop

                    oRst2.Close()

                End If

                oRst.Close()

            End If


            ' Grouping on both columns yields each TaskName/STab pair once, ordered by TaskName.
            oRst.Open("Select [TaskName], [STab] from tblSchedules where [Option] is null group by [STab], [TaskName] order by [TaskName]", oConn, 0, 1)

            If (oRst.State) Then

                oRst2.Open("Select * from " & strTable & " where 1=2", oConn, 0, 2)


                If (oRst2.State) Then

                    Do While (Not oRst.EOF)

                        'Add the Parameter 

                        oRst2.AddNew()
                        oRst2.Item("TaskName") = oRst.Item("TaskName").Value
                        oRst2.Item("Report Name") = oRst.Item("STab").Value
                        ' Each row from this pass is marked for export in HTML to the current
                        ' Export folder.
                        oRst2.Item("Export") = "Y"
                        oRst2.Item("Export Path") = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("Export", True)
                        oRst2.Item("Export Format") = "HTML"
                        oRst2.Update()

                        oRst.MoveNext()

                    Loop

                    oRst2.Close()

                End If

                oRst.Close()

            End If

            oConn.Close()
        End If

        ' Clearing the references releases the COM objects.
        oRst = Nothing
        oRst2 = Nothing
        oConn = Nothing

    End Sub

#End Region

End Class
