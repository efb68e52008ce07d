' Copies one scheduled task's replace settings from the program database into timestamped tables
' of the export database, and reads a stored entry type back from a given database. Each Add_
' method follows the same pattern: it opens a source connection and a destination connection for
' the active back end, reads the rows for strTaskName forward-only, issues one INSERT per row, and
' closes everything in Finally. They depend on strTaskName and objExport, including its table
' timestamp, being set before they run. PrepareAceTypeforReplace opens its own connection to the
' database it is given and returns its result through a ByRef argument.
Imports NTFSManagerAnalyser
Imports NTFSAuditorAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.ReportServices

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits Form

    ''' <summary>
    ''' Copies the saved entry types for task strTaskName from the settings database into the working
    ''' database. Every call appends, and rows already present for the task are left as they are.
    ''' </summary>
    Private Sub Add_ReplaceAceTypes()
        Dim lcon_bl As Object = Nothing
        Dim lcon_bl_bm As Object = Nothing
        Dim lrst As Object = Nothing

        lcon_bl = CreateObject("ADODB.Connection")
        lcon_bl_bm = CreateObject("ADODB.Connection")
        lrst = CreateObject("ADODB.Recordset")
        Dim ltablename As String = String.Empty
        'Code to open the connection and record set to the Program database
        If i.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' With Access, lcon_bl reads from the local program database file and lcon_bl_bm
            ' writes to the export database for "Permission Manager". ltablename stays empty, so
            ' the source table name has no prefix.
            lcon_bl.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            lcon_bl_bm.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            mGlob.OpenDBConnectionEx(lcon_bl, ADConnectionManager.GetSQLDBName)
            mGlob.OpenDBConnectionEx(lcon_bl_bm, objExport.SingleSQLDbName("Permission Manager"))
            ' Only the SQL back end puts the configured table prefix plus "Info" in front of
            ' source table names. The destination names built below always carry the prefix and
            ' the export timestamp.
            ltablename = ADConnectionManager.GetSQLTablesName + "Info"
        End If
        Try
        ' ADO State is an integer, and an open object reports 1, so the bitwise And is nonzero
        ' only when both are open. For example, 1 And 1 gives 1 and the copy runs, while 1 And 0
        ' gives 0 and the method silently does nothing.
        If lcon_bl.State And lcon_bl_bm.State Then
            ' Cursor type 0 and lock type 1 are forward-only and read-only, which is enough for a
            ' single pass that only reads values.
            lrst.Open("Select * from [" & ltablename & "tblManagerReplaceAceTypes] where TaskName = " & mGlob.Quotes(strTaskName), lcon_bl, 0, 1)
            If lrst.State Then
                Do While Not lrst.EOF
                    ' Each value goes through mGlob.Quotes before it is placed in the statement.
                    ' Nothing is deleted first, so running this twice for the same task inserts
                    ' duplicate rows.
                    lcon_bl_bm.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblReplaceAceTypes] ([TaskName],[Name]) values (" & mGlob.Quotes(strTaskName) & "," & mGlob.Quotes(lrst("Name").value) & ")")
                    lrst.MoveNext
                Loop
                lrst.Close()
            End If
            ' Closing the source here sets its State to 0, so the matching check in Finally skips
            ' a second Close.
            lcon_bl.Close()
        End If
        Finally
            ' There is no Catch, so a failed insert stops the copy partway and the exception
            ' reaches the caller. These checks close only the objects still open at that point.
            If lrst.State Then lrst.Close()
            If lcon_bl.State Then lcon_bl.Close()
        If lcon_bl_bm.State Then lcon_bl_bm.Close()
        End Try
        ' Releasing the references after Finally lets the COM objects be freed without waiting for
        ' garbage collection.
        lcon_bl = Nothing
        lrst = Nothing
        lcon_bl_bm = Nothing
    End Sub

    ''' <summary>
    ''' Same copy as Add_ReplaceAceTypes, for the apply-onto options, with Mode carried across.
    ''' </summary>
    Private Sub Add_ReplaceApplyontoOption()
        Dim lcon_bl As Object = Nothing
        Dim lcon_bl_bm As Object = Nothing
        Dim lrst As Object = Nothing

        lcon_bl = CreateObject("ADODB.Connection")
        lcon_bl_bm = CreateObject("ADODB.Connection")
        lrst = CreateObject("ADODB.Recordset")
        Dim ltablename As String = String.Empty
        'Code to open the connection and record set to the Program database
        If i.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lcon_bl.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            lcon_bl_bm.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            mGlob.OpenDBConnectionEx(lcon_bl, ADConnectionManager.GetSQLDBName)
            mGlob.OpenDBConnectionEx(lcon_bl_bm, objExport.SingleSQLDbName("Permission Manager"))
            ltablename = ADConnectionManager.GetSQLTablesName + "Info"
        End If
        Try
        If lcon_bl.State And lcon_bl_bm.State Then
            lrst.Open("Select * from [" & ltablename & "tblManagerReplaceApplyontoOption] where TaskName = " & mGlob.Quotes(strTaskName), lcon_bl, 0, 1)
            If lrst.State Then
                Do While Not lrst.EOF
                    ' Mode is copied as text through Quotes, just like Name.
                    lcon_bl_bm.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblReplaceApplyontoOption] ([TaskName],[Name],[Mode]) values (" & mGlob.Quotes(strTaskName) & "," & mGlob.Quotes(lrst("Name").value) & "," & mGlob.Quotes(lrst("Mode").value) & ")")
                    lrst.MoveNext
                Loop
                lrst.Close()
            End If
            lcon_bl.Close()
        End If
        Finally
            If lrst.State Then lrst.Close()
            If lcon_bl.State Then lcon_bl.Close()
        If lcon_bl_bm.State Then lcon_bl_bm.Close()
        End Try
        lcon_bl = Nothing
        lrst = Nothing
        lcon_bl_bm = Nothing
    End Sub

    ''' <summary>
    ''' Same copy as Add_ReplaceAceTypes, for the selected entries, with user, share path and old permissions carried
    ''' across.
    ''' </summary>
    Private Sub Add_ReplaceSelectedEntries()
        Dim lcon_bl As Object = Nothing
        Dim lcon_bl_bm As Object = Nothing
        Dim lrst As Object = Nothing

        lcon_bl = CreateObject("ADODB.Connection")
        lcon_bl_bm = CreateObject("ADODB.Connection")
        lrst = CreateObject("ADODB.Recordset")
        Dim ltablename As String = String.Empty
        'Code to open the connection and record set to the Program database
        If i.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lcon_bl.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSManagerInfo.src", True))
            lcon_bl_bm.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objExport.DbName("Permission Manager"))
        Else
            mGlob.OpenDBConnectionEx(lcon_bl, ADConnectionManager.GetSQLDBName)
            mGlob.OpenDBConnectionEx(lcon_bl_bm, objExport.SingleSQLDbName("Permission Manager"))
            ltablename = ADConnectionManager.GetSQLTablesName + "Info"
        End If
        Try
        If lcon_bl.State And lcon_bl_bm.State Then
            lrst.Open("Select * from [" & ltablename & "tblManagerReplaceSelectedEntries] where TaskName = " & mGlob.Quotes(strTaskName), lcon_bl, 0, 1)
            If lrst.State Then
                Do While Not lrst.EOF
                    ' Source columns are read by name, so the four destination columns must exist
                    ' in the source table with the same names, including the spaces.
                    lcon_bl_bm.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblReplaceSelectedEntries] ([TaskName],[User Name],[Share Path],[Old Permissions]) values (" & mGlob.Quotes(strTaskName) & "," & mGlob.Quotes(lrst("User Name").value) & "," & mGlob.Quotes(lrst("Share Path").value) & "," & mGlob.Quotes(lrst("Old Permissions").value) & ")")
                    lrst.MoveNext
                Loop
                lrst.Close()
            End If
            lcon_bl.Close()
        End If
        Finally
            If lrst.State Then lrst.Close()
            If lcon_bl.State Then lcon_bl.Close()
        If lcon_bl_bm.State Then lcon_bl_bm.Close()
        End Try
        lcon_bl = Nothing
        lrst = Nothing
        lcon_bl_bm = Nothing
    End Sub

    ''' <summary>
    ''' Reads the Name values stored for scheduleid in the replace entry type table of dbName and
    ''' writes them into aceTypeName. Errors are logged rather than thrown, so the caller always
    ''' gets control back.
    ''' </summary>
    Private Sub PrepareAceTypeforReplace(ByVal logfile As String, ByVal scheduleid As String, ByVal dbName As String, ByRef aceTypeName As String, ByVal tableTimeStamp As String)
        Dim lbd As Boolean
        Dim lcount As Short
        Dim lcon_bl As Object = Nothing
        Dim lrst As Object = Nothing
        Try
            If i.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lcon_bl = CreateObject("ADODB.Connection")
                lcon_bl.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbName)
            Else
                ' On SQL, the connection object comes from OpenDBConnectionEx, so lcon_bl can
                ' still be Nothing if that call fails. The Finally block checks for this.
                mGlob.OpenDBConnectionEx(lcon_bl, dbName)
            End If
            lbd = False
            'Code to open the connection and record set to the Program database
            If lcon_bl.State Then
                If i.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    lrst = CreateObject("ADODB.Recordset")
                    ' Cursor location 3 is a client-side cursor, which matches the adUseClient
                    ' option used on the SQL path.
                    lrst.CursorLocation = 3
                    lrst.Open("Select [Name] from [tblReplaceAceTypes] where [TaskName] = " & mGlob.Quotes(scheduleid), lcon_bl, 0, 1)
                Else
                    ' On SQL the table name has both the prefix and the tableTimeStamp given by
                    ' the caller, while the Access query above uses the bare table name.
                    i.OpenRecordsetEx_WithLocation(lcon_bl, lrst, "Select [Name] from [" & ADConnectionManager.GetSQLTablesName & tableTimeStamp & "tblReplaceAceTypes] where [TaskName] = " & mGlob.Quotes(scheduleid), mGlob.CursorLocationEnum.adUseClient)
                End If
                If lrst.State Then
                    lcount = -1
                    While Not lrst.EOF
                        lcount += 1
                        ' aceTypeName is overwritten on every row. With rows A then B the caller
                        ' receives B, and with no rows it keeps the value it had on entry.
                        aceTypeName = lrst("Name").Value.ToString
                        lrst.MoveNext()
                    End While
                    lrst.Close()
                End If
                lcon_bl.Close()
            End If
        Catch ex As Exception
            ' The error number and description come from Err rather than ex, and are written to
            ' the suite error log in the report export folder under the "Schedule" category.
            i.WriteToLogFile(i.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareAceTypeforReplace", Nothing)
        Finally
            ' lrst stays Nothing when the connection never opened, so the IsNot Nothing tests must
            ' come first to avoid reading State on Nothing.
            If lrst IsNot Nothing AndAlso lrst.State Then lrst.Close()
            If lcon_bl IsNot Nothing AndAlso lcon_bl.State Then lcon_bl.Close()
            lrst = Nothing
            lcon_bl = Nothing
        End Try
    End Sub
End Class
End Namespace
