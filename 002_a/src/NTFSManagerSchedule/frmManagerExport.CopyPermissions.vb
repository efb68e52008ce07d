' Copies one task's rows (the task named by strTaskName) from four source tables into per-run
' tables of the Permission Manager database, with one method per table. Each method opens a source
' and a target connection chosen by BackEndDatabase, selects the task's rows through
' CreateSqlCommand, and inserts them one at a time into a target table whose name carries
' objExport.Gstr_TableTimeStamp. The methods read strTaskName, BackEndDatabase and objExport but
' change none of them. None creates its target table, so that table must exist before the call or
' the first insert fails.
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds an ADODB.Command on an open connection and appends one input parameter per value, in
    ''' argument order, so the values bind to the ? markers from left to right. The caller runs it
    ''' with Execute.
    ''' </summary>
    Private Function CreateSqlCommand(ByVal Lc_Con As Object, ByVal Lc_SQL As String, ByVal ParamArray Lc_Values() As Object) As Object
        Dim Lc_Cmd As Object = CreateObject("ADODB.Command")
        Lc_Cmd.ActiveConnection = Lc_Con
        Lc_Cmd.CommandText = Lc_SQL
        For Each Lc_Value As Object In Lc_Values
            ' Nothing and DBNull both become an empty string, so a null source column is written
            ' as empty text rather than NULL. Other values go in as their ToString text, e.g. the
            ' number 5 as "5".
            Dim Lc_Text As String = If(Lc_Value Is Nothing OrElse IsDBNull(Lc_Value), String.Empty, Lc_Value.ToString())
            ' In ADO, type 202 is a variable-length Unicode string and direction 1 is input. The
            ' size is the text length but at least 1, so an empty string still gets a non-zero
            ' declared size.
            Lc_Cmd.Parameters.Append(Lc_Cmd.CreateParameter("", 202, 1, Math.Max(Lc_Text.Length, 1), Lc_Text))
        Next
        Return Lc_Cmd
    End Function

    ''' <summary>
    ''' Copies the stored revoke permissions of task strTaskName into this run's table in the Permission
    ''' Manager database. The three methods below follow the same steps for their own tables.
    ''' </summary>
    Private Sub Add_RevokePermissions()

        Dim Lc_Con As Object = Nothing
        Dim Lc_Con1 As Object = Nothing
        Dim Lc_Rs As Object = Nothing
        Lc_Con = CreateObject("ADODB.Connection")
        Lc_Con1 = CreateObject("ADODB.Connection")
        Lc_Rs = CreateObject("ADODB.Recordset")

        ' Stays empty for Access, so the source table is read by its bare name there. On SQL
        ' Server it becomes the shared table prefix plus "Info".
        Dim Lc_SQLTabName As String = String.Empty


        ' Lc_Con is the source of the stored task settings and Lc_Con1 the Permission Manager
        ' target. An exception from these opens reaches the caller before the Try is entered.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Lc_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Lc_Con1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Lc_Con, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Lc_Con1, objExport.SingleSQLDbName("Permission Manager"))
            ' For example, if GetSQLTablesName returned "P_", the source table would be
            ' [P_InfotblRevokeManagerPermissions]. The target, which takes the prefix in both back
            ' ends, would be [P_<timestamp>tblRevokeManagerPermissions].
            Lc_SQLTabName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If

        Try
        ' The two State values are combined with a bitwise And, so the copy runs only when both
        ' share a set bit, as when both connections are open. Otherwise nothing is copied and no
        ' error is raised.
        If Lc_Con.State And Lc_Con1.State Then

            ' Only the table name is concatenated into the SQL text; the task name is bound as a
            ' parameter. Execute returns a new recordset, which replaces the one created above.
            Lc_Rs = CreateSqlCommand(Lc_Con, "Select * from [" & Lc_SQLTabName & "tblRevokeManagerPermissions] where TaskName = ?", strTaskName).Execute()
            If Lc_Rs.State Then
                While Not Lc_Rs.EOF
                    ' TaskName is written from strTaskName, which the where clause makes equal to the
                    ' source value. Each row is inserted on its own with no transaction, so an
                    ' error partway keeps the rows already copied. Rows already in the target are
                    ' not checked, so a second call adds duplicates.
                    CreateSqlCommand(Lc_Con1, "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblRevokeManagerPermissions] ([TaskName],[Permissions]) values (?,?)", strTaskName, Lc_Rs("Permissions").value).Execute()
                    Lc_Rs.MoveNext()
                End While
                Lc_Rs.Close()
            End If
            ' Closing the source here lets the Finally skip it, while the target stays open until
            ' the Finally.
            Lc_Con.Close()
        End If
        Finally
            ' On the normal path these checks find the recordset and source already closed. After
            ' an exception they release whatever is still open, and the exception then continues
            ' to the caller.
            If Lc_Rs.State Then
                Lc_Rs.Close()
            End If
            If Lc_Con.State Then
                Lc_Con.Close()
            End If

        If Lc_Con1.State Then
            Lc_Con1.Close()
        End If
        End Try

        ' Clearing the references lets the COM objects be released. This is reached only when no
        ' exception left the Try.
        Lc_Con = Nothing
        Lc_Rs = Nothing
        Lc_Con1 = Nothing


    End Sub

    ''' <summary>
    ''' Copies the folder search ranges of task strTaskName into this run's table.
    ''' </summary>
    Private Sub Add_RevokeFldrSearch()

        Dim Lc_Con As Object = Nothing
        Dim Lc_Con1 As Object = Nothing
        Dim Lc_Rs As Object = Nothing
        Lc_Con = CreateObject("ADODB.Connection")
        Lc_Con1 = CreateObject("ADODB.Connection")
        Lc_Rs = CreateObject("ADODB.Recordset")

        Dim Lc_SQLTabName As String = String.Empty


        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Lc_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Lc_Con1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Lc_Con, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Lc_Con1, objExport.SingleSQLDbName("Permission Manager"))
            ' Tables are named as in Add_RevokePermissions: the source gets the "Info" prefix only
            ' on SQL Server, while the target always gets the prefix and the run's timestamp.
            Lc_SQLTabName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If

        Try
        If Lc_Con.State And Lc_Con1.State Then

            Lc_Rs = CreateSqlCommand(Lc_Con, "Select * from [" & Lc_SQLTabName & "tblRevokeManagerFolderSearch] where TaskName = ?", strTaskName).Execute()
            If Lc_Rs.State Then
                While Not Lc_Rs.EOF
                    ' Both search strings are copied unchanged, in the order of the three ?
                    ' markers. A null start or end string is stored as empty text.
                    CreateSqlCommand(Lc_Con1, "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblRevokeManagerFolderSearch] ([TaskName],[SearchStartString],[SearchEndString]) values (?,?,?)", strTaskName, Lc_Rs("SearchStartString").value, Lc_Rs("SearchEndString").value).Execute()

                    Lc_Rs.MoveNext()
                End While
                Lc_Rs.Close()
            End If
            Lc_Con.Close()
        End If
        Finally
            If Lc_Rs.State Then
                Lc_Rs.Close()
            End If
            If Lc_Con.State Then
                Lc_Con.Close()
            End If

        If Lc_Con1.State Then
            Lc_Con1.Close()
        End If
        End Try

        Lc_Con = Nothing
        Lc_Rs = Nothing
        Lc_Con1 = Nothing

    End Sub

    ''' <summary>
    ''' Copies the permissions to grant for task strTaskName into this run's table.
    ''' </summary>
    Private Sub Add_ManagerPermissions()

        Dim Lc_Con As Object = Nothing
        Dim Lc_Con1 As Object = Nothing
        Dim Lc_Rs As Object = Nothing
        Lc_Con = CreateObject("ADODB.Connection")
        Lc_Con1 = CreateObject("ADODB.Connection")
        Lc_Rs = CreateObject("ADODB.Recordset")

        Dim Lc_SQLTabName As String = String.Empty


        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Lc_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Lc_Con1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Lc_Con, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Lc_Con1, objExport.SingleSQLDbName("Permission Manager"))
            Lc_SQLTabName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If


        Try
        If Lc_Con.State And Lc_Con1.State Then

            ' This reads the grant list, tblManagerPermissions, rather than the revoke list.
            ' Otherwise the row loop matches Add_RevokePermissions, including duplicates on a
            ' repeated call.
            Lc_Rs = CreateSqlCommand(Lc_Con, "Select * from [" & Lc_SQLTabName & "tblManagerPermissions] where TaskName = ?", strTaskName).Execute()
            If Lc_Rs.State Then
                While Not Lc_Rs.EOF
                    CreateSqlCommand(Lc_Con1, "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblManagerPermissions] ([TaskName],[Permissions]) values (?,?)", strTaskName, Lc_Rs("Permissions").value).Execute()
                    Lc_Rs.MoveNext()
                End While
                Lc_Rs.Close()
            End If
            Lc_Con.Close()
        End If
        Finally
            If Lc_Rs.State Then
                Lc_Rs.Close()
            End If
            If Lc_Con.State Then
                Lc_Con.Close()
            End If

        ' The target connection is closed only here, on both the normal path and the exception
        ' path.
        If Lc_Con1.State Then
            Lc_Con1.Close()
        End If
        End Try

        Lc_Con = Nothing
        Lc_Rs = Nothing
        Lc_Con1 = Nothing

    End Sub

    ''' <summary>
    ''' Copies the orphaned SIDs to revoke for task strTaskName into this run's table.
    ''' </summary>
    Private Sub Add_RevokeOrphanedSID()

        Dim Lc_Con As Object = Nothing
        Dim Lc_Con1 As Object = Nothing
        Dim Lc_Rs As Object = Nothing
        Lc_Con = CreateObject("ADODB.Connection")
        Lc_Con1 = CreateObject("ADODB.Connection")
        Lc_Rs = CreateObject("ADODB.Recordset")

        Dim Lc_SQLTabName As String = String.Empty


        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Lc_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            Lc_Con1.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(Lc_Con, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(Lc_Con1, objExport.SingleSQLDbName("Permission Manager"))
            Lc_SQLTabName = NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "Info"
        End If

        Try
        If Lc_Con.State And Lc_Con1.State Then

            Lc_Rs = CreateSqlCommand(Lc_Con, "Select * from [" & Lc_SQLTabName & "tblRevokeManagerOrphanedSIDs] where TaskName = ?", strTaskName).Execute()
            If Lc_Rs.State Then
                While Not Lc_Rs.EOF
                    ' Each SID is inserted as a Unicode string parameter, whatever its stored
                    ' type, because CreateSqlCommand converts every value with ToString.
                    CreateSqlCommand(Lc_Con1, "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblRevokeManagerOrphanedSIDs] ([TaskName],[SID]) values (?,?)", strTaskName, Lc_Rs("SID").value).Execute()
                    Lc_Rs.MoveNext()
                End While
                Lc_Rs.Close()
            End If
            Lc_Con.Close()
        End If
        Finally
            If Lc_Rs.State Then
                Lc_Rs.Close()
            End If
            If Lc_Con.State Then
                Lc_Con.Close()
            End If

        If Lc_Con1.State Then
            Lc_Con1.Close()
        End If
        End Try

        ' As in the other methods, this runs only when the copy finished without an exception.
        Lc_Con = Nothing
        Lc_Rs = Nothing
        Lc_Con1 = Nothing

    End Sub
End Class
End Namespace
