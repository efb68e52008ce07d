' Copies the per-folder level settings saved for the current task and report from the info
' database into a target database, either the vulnerabilities store or the reports store. Each
' method picks the Access or SQL Server path from DataAccessHelper.BackEndDatabase and, on that
' path, opens a source and a target connection. It then reads the source rows filtered by
' _taskName and the "Report Name" value of _reportSource, and appends them one by one to an empty
' recordset on the target table. Both methods read the form fields _taskName, _reportSource and
' _dataHandler, which must be set before either is called.
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the folder level rows of the current task and report into the Vulnerabilities
    ''' database's tblVulnerabilitiesFolderLevels table.
    ''' </summary>
    Private Sub SaveVulnerabilityLevels()
        ' Any failing statement, such as an open, a field assignment or an Update, is skipped and
        ' execution goes on with the next line, so this method never raises to its caller and can
        ' leave a partly copied set of rows.
        On Error Resume Next


        Dim isSourceConnected As Boolean
        Dim isTargetConnected As Boolean
        Dim DBConnection As Object = Nothing
        Dim DBConnection1 As Object = Nothing
        Dim rstInfo As Object
        Dim rtReport As Object = Nothing
        rstInfo = Nothing
        isSourceConnected = False
        Dim rtReportOpen As Boolean = False
        isTargetConnected = False
        Dim rstInfoClone As Boolean = False
        Dim strCurPath As String

        ' The backend setting decides which open and close helpers are used; every later open and
        ' close checks the same setting so that each object is released by the helper family that
        ' created it.
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strCurPath = "NTFSSAInfo.src"
            ' On Access the source is the NTFSSAInfo.src file resolved through CurrentPath, and
            ' the target file comes from _dataHandler.DbName.
            isSourceConnected = mGlob.OpenConnection(DBConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(strCurPath, True))
            isTargetConnected = mGlob.OpenConnection(DBConnection1, _dataHandler.DbName("Vulnerabilities"))
            ' A forward-only, read-only, client-side cursor is enough because the source rows are
            ' read once, in order, and never changed.
            rtReportOpen = mGlob.OpenRecordSet(rtReport, "SELECT * FROM [tblFolderPermSpecificLevels] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), DBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' The condition 1=2 matches no rows, so this returns an empty recordset that still
            ' carries the target table's columns; the optimistic lock lets AddNew and Update
            ' insert through it.
            rstInfoClone = mGlob.OpenRecordSet(rstInfo, "SELECT * FROM [tblVulnerabilitiesFolderLevels] WHERE 1=2", DBConnection1, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
        Else
            ' On SQL Server the source database is named by GetSQLDBName, and source table names
            ' get the GetSQLTablesName prefix.
            isSourceConnected = mGlob.OpenDBConnectionEx(DBConnection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            isTargetConnected = mGlob.OpenDBConnectionEx(DBConnection1, _dataHandler.SingleSQLDbName("Vulnerabilities"))
            rtReportOpen = mGlob.OpenRecordsetEx(DBConnection, rtReport, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblFolderPermSpecificLevels] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
            ' The target table name joins the table prefix, _dataHandler's task name and timestamp
            ' strings and the base table name, so each task run writes to its own table.
            rstInfoClone = mGlob.OpenRecordsetEx(DBConnection1, rstInfo, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblVulnerabilitiesFolderLevels] WHERE 1=2")
        End If


        ' The nesting makes sure a recordset is only used or closed when its own open and the
        ' opens around it succeeded.
        If isSourceConnected Then
            If isTargetConnected Then
                If rtReportOpen Then
                    If rstInfoClone Then
                        ' Each pass copies the same nine named columns into a new target row; with
                        ' no source rows the loop does not run and nothing is inserted, but the
                        ' closes below still run.
                        While Not rtReport.EOF
                            rstInfo.AddNew()
                            rstInfo("TaskName").Value = rtReport("TaskName").Value
                            rstInfo("Folder Path").Value = rtReport("Folder Path").Value
                            rstInfo("ReportID").Value = rtReport("ReportID").Value
                            rstInfo("Include Upto").Value = rtReport("Include Upto").Value
                            rstInfo("Include OnlyOn").Value = rtReport("Include OnlyOn").Value
                            rstInfo("Include After").Value = rtReport("Include After").Value
                            rstInfo("Include LeafNodes").Value = rtReport("Include LeafNodes").Value
                            rstInfo("Sub-Folder Levels").Value = rtReport("Sub-Folder Levels").Value
                            rstInfo("Suffix Value").Value = rtReport("Suffix Value").Value
                            ' Update commits the new row before the source advances, so each
                            ' source row yields exactly one insert attempt.
                            rstInfo.Update()
                            rtReport.MoveNext()
                        End While
                        ' The target recordset is closed inside this branch, so it is only closed
                        ' here when it was opened.
                        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            mGlob.CloseRecordset(rstInfo, True)
                        Else
                            mGlob.CloseRecordsetEx(rstInfo)
                        End If
                    End If
                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mGlob.CloseRecordset(rtReport, True)
                    Else
                        mGlob.CloseRecordsetEx(rtReport)
                    End If
                End If
                ' The target connection is closed only when it opened and the source connection
                ' also opened.
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseConnection(DBConnection1)
                Else
                    mGlob.CloseDBConnectionEx(DBConnection1)
                End If
            End If
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection)
            Else
                mGlob.CloseDBConnectionEx(DBConnection)
            End If
        End If
        ' This second round of closes runs whatever the open results were; closes on objects that
        ' were already closed or never opened are passed over by On Error Resume Next.
        If rtReport IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(rstInfo, True)
            Else
                mGlob.CloseRecordsetEx(rstInfo)
            End If

        End If
        If rstInfo IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(rtReport, True)
            Else
                mGlob.CloseRecordsetEx(rtReport)
            End If
        End If
        ' A connection variable that is still set is closed here, which also covers a target
        ' connection that opened while the source connection did not.
        If DBConnection IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection)
            Else
                mGlob.CloseDBConnectionEx(DBConnection)
            End If
        End If
        If DBConnection1 IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection1)
            Else
                mGlob.CloseDBConnectionEx(DBConnection1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same steps as SaveVulnerabilityLevels, but writes into the Reports database's
    ''' tblFolderLevelsBR table; a change to the copy logic in one method needs the same change in
    ''' the other.
    ''' </summary>
    Private Sub SaveReportLevels()
        ' Errors are skipped just as in SaveVulnerabilityLevels, so a failed open or insert is not
        ' reported to the caller.
        On Error Resume Next


        Dim isSourceConnected As Boolean
        Dim isTargetConnected As Boolean
        Dim DBConnection As Object = Nothing
        Dim DBConnection1 As Object = Nothing
        Dim rstInfo As Object
        Dim rtReport As Object = Nothing
        rstInfo = Nothing
        isSourceConnected = False
        Dim rtReportOpen As Boolean = False
        isTargetConnected = False
        Dim rstInfoClone As Boolean = False
        Dim strCurPath As String

        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strCurPath = "NTFSSAInfo.src"
            isSourceConnected = mGlob.OpenConnection(DBConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(strCurPath, True))
            ' The target here is the "Reports" database rather than "Vulnerabilities"; the source
            ' query on the next line is the same one SaveVulnerabilityLevels uses.
            isTargetConnected = mGlob.OpenConnection(DBConnection1, _dataHandler.DbName("Reports"))
            rtReportOpen = mGlob.OpenRecordSet(rtReport, "SELECT * FROM [tblFolderPermSpecificLevels] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), DBConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' The empty-result query gives an insert-only recordset over tblFolderLevelsBR with
            ' that table's columns.
            rstInfoClone = mGlob.OpenRecordSet(rstInfo, "SELECT * FROM [tblFolderLevelsBR] WHERE 1=2", DBConnection1, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
        Else
            isSourceConnected = mGlob.OpenDBConnectionEx(DBConnection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            ' SingleSQLDbName resolves the Reports database on the SQL Server path.
            isTargetConnected = mGlob.OpenDBConnectionEx(DBConnection1, _dataHandler.SingleSQLDbName("Reports"))
            rtReportOpen = mGlob.OpenRecordsetEx(DBConnection, rtReport, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblFolderPermSpecificLevels] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
            ' As in the vulnerabilities copy, the target table name carries the prefix plus the
            ' task name and timestamp strings, followed by tblFolderLevelsBR.
            rstInfoClone = mGlob.OpenRecordsetEx(DBConnection1, rstInfo, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblFolderLevelsBR] WHERE 1=2")
        End If


        ' Opens are checked from the outside in: source connection, target connection, source
        ' recordset, target recordset.
        If isSourceConnected Then
            If isTargetConnected Then
                If rtReportOpen Then
                    If rstInfoClone Then
                        ' The column list must match both the source table and tblFolderLevelsBR;
                        ' a missing column fails only that assignment, and the row is still saved
                        ' without that value.
                        While Not rtReport.EOF
                            rstInfo.AddNew()
                            rstInfo("TaskName").Value = rtReport("TaskName").Value
                            rstInfo("Folder Path").Value = rtReport("Folder Path").Value
                            rstInfo("ReportID").Value = rtReport("ReportID").Value
                            rstInfo("Include Upto").Value = rtReport("Include Upto").Value
                            rstInfo("Include OnlyOn").Value = rtReport("Include OnlyOn").Value
                            rstInfo("Include After").Value = rtReport("Include After").Value
                            rstInfo("Include LeafNodes").Value = rtReport("Include LeafNodes").Value
                            rstInfo("Sub-Folder Levels").Value = rtReport("Sub-Folder Levels").Value
                            rstInfo("Suffix Value").Value = rtReport("Suffix Value").Value
                            rstInfo.Update()
                            rtReport.MoveNext()
                        End While
                        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            mGlob.CloseRecordset(rstInfo, True)
                        Else
                            mGlob.CloseRecordsetEx(rstInfo)
                        End If
                    End If
                    ' The source recordset is closed whether or not the target recordset opened.
                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mGlob.CloseRecordset(rtReport, True)
                    Else
                        mGlob.CloseRecordsetEx(rtReport)
                    End If
                End If
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseConnection(DBConnection1)
                Else
                    mGlob.CloseDBConnectionEx(DBConnection1)
                End If
            End If
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection)
            Else
                mGlob.CloseDBConnectionEx(DBConnection)
            End If
        End If
        ' As in the vulnerabilities copy, the remaining recordset and connection closes run
        ' regardless of the earlier results, with errors from closing released objects skipped.
        If rtReport IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(rstInfo, True)
            Else
                mGlob.CloseRecordsetEx(rstInfo)
            End If

        End If
        If rstInfo IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(rtReport, True)
            Else
                mGlob.CloseRecordsetEx(rtReport)
            End If
        End If
        If DBConnection IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection)
            Else
                mGlob.CloseDBConnectionEx(DBConnection)
            End If
        End If
        ' The target connection is closed here even when the source connection failed, since the
        ' nested block above never reaches it in that case.
        If DBConnection1 IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(DBConnection1)
            Else
                mGlob.CloseDBConnectionEx(DBConnection1)
            End If
        End If

    End Sub
End Class
