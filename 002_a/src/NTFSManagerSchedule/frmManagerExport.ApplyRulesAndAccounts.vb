' Copies the current task's rule settings and two account lists out of the info store (an Access
' file or a SQL database) into tables of the export's Permission Manager database. BackEndDatabase
' picks the connection style and table names for every method. strTaskName filters the source rows
' and is written as TaskName. objExport supplies the destination database and a timestamp table
' prefix. ApplyRules appends through an empty recordset, while the two account copiers send each
' source row through InsertAccountRow as a parameterised insert.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region " Permission Manager , Revoke Account , Specify Manage Rights "

    ''' <summary>
    ''' Copies each tblManagerSelectedApplyRules row whose TaskName matches strTaskName. Under On
    ''' Error Resume Next any failing open, read or write is passed over silently, so the found
    ''' flags below, not exceptions, decide which steps run.
    ''' </summary>
    Private Sub ApplyRules()
        On Error Resume Next
        Dim CurrRecordSet As Object = Nothing
        Dim rsOptions As Object = Nothing
        Dim SecuritySuiteDbconn As Object = Nothing

        Dim nRecordEffected As Object = Nothing


        Dim FoundConnection As Boolean = False
        Dim foundConnection3 As Boolean = False
        Dim FoundRecordSet As Boolean = False
        Dim FoundRecordSet3 As Boolean = False

        ' On Access the source is NTFSManagerInfo.src under the current path. On SQL the source
        ' table name gets the GetSQLTablesName prefix plus "Info", and the destination gets that
        ' prefix plus Gstr_TableTimeStamp.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            FoundConnection = OpenConnection(SecuritySuiteDbconn, mGlob.CurrentPath("NTFSManagerInfo.src", True))
            foundConnection3 = OpenConnection(rsOptions, objExport.DbName("Permission Manager"))

            ' The source is read once from start to end, so a forward-only, read-only cursor is
            ' all it needs.
            FoundRecordSet = OpenRecordSet(CurrRecordSet, "SELECT * FROM [tblManagerSelectedApplyRules]" & " WHERE TaskName = " & Quotes(strTaskName), SecuritySuiteDbconn, mGlob.CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' WHERE 1=2 matches no rows but still yields the table's columns, which gives the loop
            ' an updatable recordset to AddNew into. For example, three matching source rows
            ' become three AddNew/Update pairs here.
            FoundRecordSet3 = OpenRecordSet(nRecordEffected, "SELECT * FROM [tblManagerSelectedApplyRules]" & " WHERE 1=2", rsOptions, mGlob.CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)

        Else
            FoundConnection = OpenDBConnectionEx(SecuritySuiteDbconn, ADConnectionManager.GetSQLDBName())
            foundConnection3 = OpenDBConnectionEx(rsOptions, objExport.SingleSQLDbName("Permission Manager"))


            FoundRecordSet = OpenRecordsetEx(SecuritySuiteDbconn, CurrRecordSet, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & "InfotblManagerSelectedApplyRules]" & " WHERE TaskName = " & Quotes(strTaskName) & " ")

            FoundRecordSet3 = OpenRecordsetEx(rsOptions, nRecordEffected, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblManagerSelectedApplyRules]" & " WHERE 1=2")

        End If

        ' Nested checks close each recordset only when it opened, and close recordsets before
        ' their connections.
        If FoundConnection Then

            If foundConnection3 Then


                If FoundRecordSet Then
                    If FoundRecordSet3 Then

                        While Not (CurrRecordSet.EOF)

                            ' The nine columns are copied by name one at a time, so a column added
                            ' to this table needs its own line here. Update commits each row
                            ' before the source advances.
                            nRecordEffected.AddNew()
                            nRecordEffected("TaskName").Value = CurrRecordSet("TaskName").Value
                            nRecordEffected("ResetAllAccountMode").Value = CurrRecordSet("ResetAllAccountMode").Value

                            nRecordEffected("ResetExistAccountMode").Value = CurrRecordSet("ResetExistAccountMode").Value
                            nRecordEffected("ModifyExistAccountMode").Value = CurrRecordSet("ModifyExistAccountMode").Value

                            nRecordEffected("RemoveExplicitAccount").Value = CurrRecordSet("RemoveExplicitAccount").Value
                            nRecordEffected("IncludeDescendants").Value = CurrRecordSet("IncludeDescendants").Value

                            nRecordEffected("AllowInheritance").Value = CurrRecordSet("AllowInheritance").Value
                            nRecordEffected("CopyInheritance").Value = CurrRecordSet("CopyInheritance").Value

                            nRecordEffected("RemoveInheritance").Value = CurrRecordSet("RemoveInheritance").Value
                            nRecordEffected.Update()

                            CurrRecordSet.MoveNext()
                        End While

                        ' Access and SQL objects are released through different helpers, and the
                        ' choice must match how they were opened above.
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(nRecordEffected, True)
                        Else
                            CloseRecordsetEx(nRecordEffected)
                        End If

                    End If

                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(CurrRecordSet, True)
                    Else
                        CloseRecordsetEx(CurrRecordSet)
                    End If

                End If

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(rsOptions)
                Else
                    CloseDBConnectionEx(rsOptions)
                End If
            End If


            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(SecuritySuiteDbconn)
            Else
                CloseDBConnectionEx(SecuritySuiteDbconn)
            End If

        End If

        ' These blocks run whatever the flags were, so any object still referenced goes to the
        ' close helper again. Errors from closing something already closed are swallowed by On
        ' Error Resume Next.
        If Not CurrRecordSet Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(CurrRecordSet, True)
            Else
                CloseRecordsetEx(CurrRecordSet)
            End If
        End If
        If Not nRecordEffected Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(nRecordEffected, True)
            Else
                CloseRecordsetEx(nRecordEffected)
            End If
        End If

        If Not SecuritySuiteDbconn Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(SecuritySuiteDbconn)
            Else
                CloseDBConnectionEx(SecuritySuiteDbconn)
            End If
        End If

        If Not rsOptions Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(rsOptions)
            Else
                CloseDBConnectionEx(rsOptions)
            End If
        End If

    End Sub

    Public Sub InitializeExportDetails(ByRef InputRecordSet As Object, ByVal ExportFormat As String)
        Try
            Select Case ExportFormat
                Case "HTML"
                Case "CSV"
                Case ""
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "InitializeExportDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Copies tblRevokeManagerAccountsList rows for the task. Unlike ApplyRules, errors inside the
    ''' Try still reach the caller after Finally has closed the objects. A failure while opening,
    ''' which happens before the Try, skips that cleanup.
    ''' </summary>
    Private Sub CopyRevokeManagerAccounts()

        Dim DbConn As Object = Nothing
        Dim DbPermissionConn As Object = Nothing
        Dim oRecordset As Object = Nothing

        DbConn = CreateObject("ADODB.Connection")
        DbPermissionConn = CreateObject("ADODB.Connection")
        oRecordset = CreateObject("ADODB.Recordset")

        Dim tableName As String = String.Empty

        ' On Access, tableName stays empty, so the source table has no prefix. The destination
        ' name passed below always carries GetSQLTablesName and Gstr_TableTimeStamp, on either
        ' backend.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DbConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            DbPermissionConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(DbConn, ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(DbPermissionConn, objExport.SingleSQLDbName("Permission Manager"))
            tableName = ADConnectionManager.GetSQLTablesName() & "Info"
        End If

        Try
        ' State is numeric and And works bitwise here. Two open connections give 1 And 1 = 1,
        ' which is True. If either one is closed (0), the result is 0 and the copy is skipped.
        If DbConn.State And DbPermissionConn.State Then

            ' Arguments 0 and 1 are the ADO constants for a forward-only cursor and read-only
            ' locking.
            oRecordset.Open("Select * from [" & tableName & "tblRevokeManagerAccountsList] where TaskName = " & Quotes(strTaskName), DbConn, 0, 1)
            If oRecordset.State Then
                While Not (oRecordset.EOF)
                    ' Only ReportID, ServerName and Account Name are taken from the source row.
                    ' TaskName comes from strTaskName inside InsertAccountRow.
                    InsertAccountRow(DbPermissionConn, ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblRevokeManagerAccountsList", oRecordset("ReportID").value, oRecordset("ServerName").value, oRecordset("Account Name").value)

                    oRecordset.MoveNext()
                End While

                oRecordset.Close()
            End If
            ' DbConn is closed early, and because Finally checks State, it is not closed a second
            ' time.
            DbConn.Close()
        End If
        Finally
            ' Each object is closed only if its State is still nonzero, so whatever the Try
            ' already closed is left alone.
            If oRecordset.State Then
                oRecordset.Close()
            End If
            If DbConn.State Then
                DbConn.Close()
            End If

        If DbPermissionConn.State Then
            DbPermissionConn.Close()
        End If
        End Try

        DbConn = Nothing
        oRecordset = Nothing
        DbPermissionConn = Nothing

    End Sub

    ''' <summary>
    ''' Same flow as CopyRevokeManagerAccounts but for tblManagerAccountsList. Any change to one of
    ''' the two methods likely belongs in the other as well.
    ''' </summary>
    Private Sub CopyManagerAccounts()

        Dim DbConn As Object = Nothing
        Dim DbPermissionConn As Object = Nothing
        Dim oRecordset As Object = Nothing

        DbConn = CreateObject("ADODB.Connection")
        DbPermissionConn = CreateObject("ADODB.Connection")
        oRecordset = CreateObject("ADODB.Recordset")

        Dim tableName As String = String.Empty

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DbConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            DbPermissionConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            OpenDBConnectionEx(DbConn, ADConnectionManager.GetSQLDBName())
            OpenDBConnectionEx(DbPermissionConn, objExport.SingleSQLDbName("Permission Manager"))

            tableName = ADConnectionManager.GetSQLTablesName() & "Info"
        End If


        Try
        If DbConn.State And DbPermissionConn.State Then

            oRecordset.Open("Select * from [" & tableName & "tblManagerAccountsList] where TaskName = " & Quotes(strTaskName), DbConn, 0, 1)
            If oRecordset.State Then
                While Not (oRecordset.EOF)
                    InsertAccountRow(DbPermissionConn, ADConnectionManager.GetSQLTablesName() & objExport.Gstr_TableTimeStamp & "tblManagerAccountsList", oRecordset("ReportID").value, oRecordset("ServerName").value, oRecordset("Account Name").value)

                    oRecordset.MoveNext()
                End While

                oRecordset.Close()
            End If
            DbConn.Close()
        End If
        Finally
            If oRecordset.State Then
                oRecordset.Close()
            End If
            If DbConn.State Then
                DbConn.Close()
            End If

        If DbPermissionConn.State Then
            DbPermissionConn.Close()
        End If
        End Try

        DbConn = Nothing
        oRecordset = Nothing
        DbPermissionConn = Nothing

    End Sub

    ''' <summary>
    ''' Appends one row through positional parameters. TaskName always comes from strTaskName, not from
    ''' the source row.
    ''' </summary>
    Private Sub InsertAccountRow(ByVal conn As Object, ByVal targetTable As String, ByVal reportID As Object, ByVal serverName As Object, ByVal accountName As Object)
        Dim cmd As Object = CreateObject("ADODB.Command")
        cmd.ActiveConnection = conn
        ' The four ? markers are bound by position, so the column list must stay in the same order
        ' as the value array below.
        cmd.CommandText = "Insert into [" & targetTable & "] ([TaskName],[ReportID],[ServerName],[Account Name]) values (?,?,?,?)"
        ' Values are wrapped in an array so that one loop can build every parameter. Their order
        ' is TaskName, ReportID, ServerName, Account Name.
        For Each v As Object In New Object() {strTaskName, reportID, serverName, accountName}
            Dim paramValue As Object
            Dim paramSize As Integer = 1
            ' Nothing and DBNull both go in as DBNull.Value with size 1, because a parameter size
            ' must be at least 1.
            If v Is Nothing OrElse IsDBNull(v) Then
                paramValue = DBNull.Value
            Else
                ' Every other value goes through CStr, so a numeric ReportID of 42 is sent as "42"
                ' with size 2. An empty string still gets size 1 through Math.Max.
                Dim s As String = CStr(v)
                paramValue = s
                paramSize = Math.Max(1, Len(s))
            End If
            ' 202 and 1 are the ADO constants for a wide variable-length string and an input
            ' parameter. The empty name is allowed because binding is positional.
            cmd.Parameters.Append(cmd.CreateParameter("", 202, 1, paramSize, paramValue))
        Next
        ' Each call runs one insert, so one Execute happens per source row.
        cmd.Execute()
        cmd = Nothing
    End Sub

#End Region
End Class
End Namespace
