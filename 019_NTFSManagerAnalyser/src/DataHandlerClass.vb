' Rewrites a group's schedule table so that each remaining row names one concrete target. Single
' rows are dropped, each All row is expanded into one Selected row per domain in the group's
' domain table, and each domain row is then either relabelled for domain-only reports or replaced
' by one row per server in that domain. ADO connections to the schedule database, the domain list
' and, per row, the server list are shared through the method, and the group prefix is put in
' front of every table name. A closing set of updates normalises Option, RLevel and Src Name on
' the rows left.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSManagerCollector
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.Principal

Partial Public Class DataHandler

    ''' <summary>
    ''' GroupName is pasted into bracketed table names, so "G1" addresses [G1tblSchedules],
    ''' [G1tblDomains] and [G1tblServers]. If either of the first two connections fails to open, the
    ''' method exits before any table is touched.
    ''' </summary>
    Private Sub SavingOperation(ByRef strDBName As String, ByVal GroupName As String)
        Dim blnflg As Boolean
        Dim rsSchedules As Object = Nothing
        Dim Domainsres As Object = Nothing
        Dim Domainsrec As Object
        Dim Serversres As Object = Nothing
        Dim rsServers As Object = Nothing
        Dim Serversrec As Object = Nothing
        Dim objREPORTS As Reports

        Dim TaskName, SourceName, SName, strRlevel As String
        Try
            If Not OpenDBConnectionEx(rsSchedules, strDBName) Then Exit Sub

            If Not OpenDBConnectionEx(Domainsres, SingleSQLDbName("DomainList")) Then Exit Sub

            mGlob.ZapSQLTable("[" & GroupName & "tblServers]", SingleSQLDbName("ServerList"), "")
            mGlob.ZapSQLTable("[" & GroupName & "tblDomains]", SingleSQLDbName("ServerList"), "")

            If rsSchedules.State Then

                ' Single rows are removed outright; they are neither expanded nor carried into the
                ' later passes.
                rsSchedules.Execute("Delete from [" & GroupName & "tblSchedules] where [Option] = " & mGlob.Quotes("Single"))


                ' The value 3 is the ADO client-side cursor location. This recordset is reopened
                ' and closed once for each All row.
                Domainsrec = CreateObject("ADODB.Recordset")
                Domainsrec.CursorLocation = 3
                OpenRecordsetExWithLocation(rsSchedules, Serversrec, "Select * from [" & GroupName & "tblSchedules] where [Option] = " & mGlob.Quotes("All"), mGlob.CursorLocationEnum.adUseClient)
                If Serversrec.State Then
                    If Not Serversrec.EOF Then
                        Dim ArchiveQry, ArchiveDB As String
                        ArchiveQry = "Select * from [" & GroupName & "tblDomains]"
                        ArchiveDB = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, DbName("DomainList"), SingleSQLDbName("DomainList"))
                        ' If the group's domain table has no rows, DeleteDomain(True) runs
                        ' before any All row is expanded.
                        If Not mGlob.HasData(ArchiveQry, ArchiveDB) Then
                            DeleteDomain(True)
                        End If
                    End If
                    ' Expansion example: an All row (TaskName T, Src Name R) with domains A and B
                    ' in the group's domain table becomes two Selected rows, (T,R,A) and (T,R,B),
                    ' and the All row is then deleted. If the domain recordset fails to open, the
                    ' All row is still deleted.
                    While Not Serversrec.EOF
                        strRlevel = Nothing
                        SName = Nothing
                        SourceName = CStr(Serversrec.Fields("Src Name").Value)
                        TaskName = CStr(Serversrec.Fields("TaskName").Value)

                        OpenRecordsetEx(Domainsres, Domainsrec, "Select * from [" & GroupName & "tblDomains]")
                        If Domainsrec.State Then
                            While Not Domainsrec.EOF
                                rsSchedules.Execute("Insert into [" & GroupName & "tblSchedules] ([TaskName],[Src Name],[RLevel],[Option]) Values (" & mGlob.Quotes(TaskName) & "," & mGlob.Quotes(SourceName) & "," & mGlob.Quotes(Domainsrec.Fields("Domain Name").Value) & "," & mGlob.Quotes("Selected") & ")")
                                Domainsrec.MoveNext()
                            End While

                            Domainsrec.Close()
                        End If
                        rsSchedules.Execute("Delete from [" & GroupName & "tblSchedules] where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Src Name] = " & mGlob.Quotes(SourceName) & " And [Option] = " & mGlob.Quotes("All"))
                        Serversrec.MoveNext()
                    End While
                    Serversrec.Close()
                End If

                ' This pass picks up the rows just created and any other non-All rows. Rows whose
                ' Option is null never satisfy <> in SQL and are left for the closing updates. The
                ' client-side cursor works on the rows fetched when it opens, so rows inserted
                ' inside this loop are not revisited.
                OpenRecordsetExWithLocation(rsSchedules, Serversrec, "Select * from [" & GroupName & "tblSchedules] where [Option] <> " & mGlob.Quotes("All"), mGlob.CursorLocationEnum.adUseClient)
                If Serversrec.State Then
                    While Not Serversrec.EOF
                        strRlevel = Nothing
                        SName = Nothing
                        SourceName = CStr(Serversrec.Fields("Src Name").Value)
                        TaskName = CStr(Serversrec.Fields("TaskName").Value)

                        SName = CStr(mGlob.Nvl(Serversrec.Fields("STab").Value, ""))
                        If mGlob.ISEmpty(SName) Then
                            strRlevel = CStr(Serversrec.Fields("RLevel").Value)
                        End If
                        ' A non-empty STab exchanges the row's Src Name and STab values, keyed on
                        ' both current values.
                        If Not mGlob.ISEmpty(SName) Then
                            rsSchedules.Execute("Update [" & GroupName & "tblSchedules] Set [Src Name] = " & mGlob.Quotes(SName) & ", [STab] = " & mGlob.Quotes(SourceName) & " Where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Src Name] = " & mGlob.Quotes(SourceName) & "And [STab] = " & mGlob.Quotes(SName), , adExecuteNoRecords)
                        Else
                            blnflg = False
                            ' A row without STab carries a domain in RLevel. IsOnlyDomainReport on
                            ' the report name decides whether the domain itself becomes Src Name
                            ' or the row fans out to that domain's servers.
                            objREPORTS = New Reports
                            blnflg = objREPORTS.IsOnlyDomainReport(SourceName)
                            If blnflg Then
                                rsSchedules.Execute("Update [" & GroupName & "tblSchedules] Set [Src Name] = " & mGlob.Quotes(strRlevel) & ", [STab] = " & mGlob.Quotes(SourceName) & " Where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Src Name] = " & mGlob.Quotes(SourceName) & " And [RLevel] = " & mGlob.Quotes(strRlevel), , adExecuteNoRecords)
                            Else
                                Dim strSQL, db As String
                                ' If the group's server table has no rows for the domain,
                                ' GenerateServerFiles(strRlevel) is called before the table is
                                ' read.
                                strSQL = "Select * from [" & GroupName & "tblServers] where [Domain name]=" & mGlob.Quotes(strRlevel)
                                db = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, DbName("ServerList"), SQLDbName("ServerList"))
                                If Not mGlob.HasData(strSQL, db) Then
                                    GenerateServerFiles(strRlevel)
                                End If

                                ' The server list connection is opened and closed once per
                                ' fanned-out row. A failed open closes the other open objects and
                                ' leaves the method, with every statement already executed still
                                ' applied.
                                If Not OpenDBConnectionEx(Serversres, SingleSQLDbName("ServerList")) Then
                                    Serversrec.Close()
                                    rsSchedules.Close()
                                    Domainsres.Close()
                                    Exit Sub
                                End If

                                If Serversres.State Then
                                    OpenRecordsetEx(Serversres, rsServers, "Select * from [" & GroupName & "tblServers] where [Domain Name]= " & mGlob.Quotes(strRlevel))
                                    If rsServers.State Then

                                        While Not rsServers.EOF
                                            ' Each server becomes a Selected row with Src Name "D"
                                            ' & domain & "\" & host, RLevel "Reports" and the
                                            ' report name in STab. For example, domain A and host
                                            ' H1 give "DA\H1".
                                            rsSchedules.Execute("Insert into [" & GroupName & "tblSchedules] ([TaskName],[Src Name],[RLevel],[STab],[Option]) Values (" & mGlob.Quotes(TaskName) & "," & mGlob.Quotes("D" & rsServers.Fields("Domain Name").Value & "\" & rsServers.Fields("Host Name").Value) & "," & mGlob.Quotes("Reports") & "," & mGlob.Quotes(SourceName) & "," & mGlob.Quotes("Selected") & ")")
                                            rsServers.MoveNext()
                                        End While

                                        rsServers.Close()


                                    End If

                                    ' The source domain row is removed after the fan-out even when
                                    ' the domain had no servers, so such a row disappears without
                                    ' replacement.
                                    rsSchedules.Execute("Delete from [" & GroupName & "tblSchedules] where [TaskName] = " & mGlob.Quotes(TaskName) & " And [Src Name] = " & mGlob.Quotes(SourceName) & " And [RLevel] = " & mGlob.Quotes(strRlevel))

                                    Serversres.Close()
                                End If
                            End If
                        End If

                        Serversrec.MoveNext()
                    End While

                    Serversrec.Close()
                End If

                ' Every row with an Option ends with Option Selected and RLevel Reports. Rows with
                ' a null Option whose RLevel is not Domains get a D prefix on Src Name, and that
                ' concatenation is evaluated by the database.
                rsSchedules.Execute("Update [" & GroupName & "tblSchedules] set [Option] = " & mGlob.Quotes("Selected") & " where [Option] is not null", , adExecuteNoRecords)
                rsSchedules.Execute("Update [" & GroupName & "tblSchedules] Set [Rlevel] = " & mGlob.Quotes("Reports") & " Where [Option] is not null", , adExecuteNoRecords)
                rsSchedules.Execute("Update [" & GroupName & "tblSchedules] Set [Src Name] = 'D' & [Src Name] Where [Option] is null and [RLevel] <> 'Domains'", , adExecuteNoRecords)

                rsSchedules.Close()
            End If
            Domainsres.Close()
        Catch ex As Exception
            CloseRecordsetEx(rsServers)
            CloseRecordsetEx(Serversrec)
            CloseRecordsetEx(Domainsrec)
            CloseDBConnectionEx(Serversres)
            CloseDBConnectionEx(Domainsres)
            CloseDBConnectionEx(rsSchedules)
            Serversrec = Nothing
            rsServers = Nothing
            rsSchedules = Nothing
            Serversres = Nothing
        End Try
    End Sub

End Class
