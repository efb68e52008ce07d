' Copies the shared-folder list rows for the current task and report from a source database into
' the reports database. It works with either back end. DataAccessHelper.BackEndDatabase picks the
' Access helpers (OpenConnection, OpenRecordSet, CloseRecordset, CloseConnection) or their SQL
' "Ex" counterparts, and the same choice is repeated at every open and close. Two connections and
' two recordsets are opened, and rows are copied only if all four succeeded. Recordsets are then
' closed before their connections.
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager

Imports NTFSAuditorManager

Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    Private Sub SaveSharedFolders()
        ' With On Error Resume Next a failing statement does not stop the method; execution
        ' continues with the next line, so the Boolean flags and Nothing checks below decide which
        ' steps run.
        On Error Resume Next
        Dim sourceConnected, reportsConnected, closeFlag As Boolean
        Dim sourceConnection As Object = Nothing
        Dim reportsConnection As Object = Nothing
        Dim targetRecordset As Object
        Dim sourceRecordset As Object = Nothing
        targetRecordset = Nothing
        sourceConnected = False
        Dim sourceRecordsetOpened As Boolean = False
        reportsConnected = False
        Dim targetRecordsetOpened As Boolean = False

        ' Access branch: the source is the file returned by CurrentPath("NTFSSAInfo.src", True)
        ' and is read forward-only and read-only on a client cursor, while the target uses a
        ' server cursor with optimistic locking so new rows can be added.
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            sourceConnected = mGlob.OpenConnection(sourceConnection, mGlob.CurrentPath("NTFSSAInfo.src", True))
            reportsConnected = mGlob.OpenConnection(reportsConnection, _dataHandler.DbName("Reports"))
            sourceRecordsetOpened = mGlob.OpenRecordSet(sourceRecordset, "SELECT * FROM [tblSharedFoldersList] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), sourceConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' WHERE 1=2 is never true, so the recordset opens empty but with the table's columns,
            ' giving AddNew a place to write without reading existing rows.
            targetRecordsetOpened = mGlob.OpenRecordSet(targetRecordset, "SELECT * FROM [tblSharedFoldersList] WHERE 1=2", reportsConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)

        Else
            ' SQL branch: the source table is the GetSQLTablesName() prefix plus
            ' "InfotblSharedFoldersList". The target name joins that prefix, Gstr_TableTaskName,
            ' Gstr_TableTimeStamp and "tblSharedFoldersList", so prefix "P", task "T" and stamp
            ' "S" give [PTStblSharedFoldersList].
            sourceConnected = mGlob.OpenDBConnectionEx(sourceConnection, GetSQLDBName())
            reportsConnected = mGlob.OpenDBConnectionEx(reportsConnection, _dataHandler.SingleSQLDbName("Reports"))
            sourceRecordsetOpened = mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, "SELECT * FROM [" & GetSQLTablesName() & "InfotblSharedFoldersList] WHERE TaskName = " & mGlob.Quotes(_taskName) & " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
            targetRecordsetOpened = mGlob.OpenRecordsetEx(reportsConnection, targetRecordset, "SELECT * FROM [" & GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblSharedFoldersList] WHERE 1=2")
        End If

        ' Each nesting level closes what it guarded once the inner levels finish, so the target
        ' recordset is closed before the source recordset and both before the connections.
        If sourceConnected = True Then
            If reportsConnected = True Then
                If sourceRecordsetOpened = True Then
                    If targetRecordsetOpened = True Then
                        ' Each source row becomes one new target row with the same eight columns.
                        ' Update stores it before MoveNext advances, and a source query with no
                        ' rows adds nothing.
                        Do While Not sourceRecordset.EOF
                            targetRecordset.AddNew()
                            targetRecordset("TaskName").Value = sourceRecordset("TaskName").Value
                            targetRecordset("ReportID").Value = sourceRecordset("ReportID").Value
                            targetRecordset("ServerName").Value = sourceRecordset("ServerName").Value
                            targetRecordset("Folder Path").Value = sourceRecordset("Folder Path").Value
                            targetRecordset("Folder Level").Value = sourceRecordset("Folder Level").Value
                            targetRecordset("Include subFolders").Value = sourceRecordset("Include subFolders").Value
                            targetRecordset("DomainName").Value = sourceRecordset("DomainName").Value
                            targetRecordset("IsEnumerateShare").Value = sourceRecordset("IsEnumerateShare").Value
                            targetRecordset.Update()
                            sourceRecordset.MoveNext()
                        Loop
                        ' The close helper must match the back end that opened the recordset, so
                        ' the same BackEndDatabase test is repeated here.
                        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            closeFlag = True
                            mGlob.CloseRecordset(targetRecordset, closeFlag)
                        Else
                            mGlob.CloseRecordsetEx(targetRecordset)
                        End If
                    End If
                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        closeFlag = True
                        mGlob.CloseRecordset(sourceRecordset, closeFlag)
                    Else
                        mGlob.CloseRecordsetEx(sourceRecordset)
                    End If
                End If
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseConnection(reportsConnection)
                Else
                    mGlob.CloseDBConnectionEx(reportsConnection)
                End If
            End If
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(sourceConnection)
            Else
                mGlob.CloseDBConnectionEx(sourceConnection)
            End If
        End If
        ' These checks run whatever flags were set above, handing any recordset or connection that
        ' is not Nothing to the matching close helper. This covers an open that succeeded while a
        ' sibling open failed and so skipped the nested block.
        If Not sourceRecordset Is Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                closeFlag = True
                mGlob.CloseRecordset(sourceRecordset, closeFlag)
            Else
                mGlob.CloseRecordsetEx(sourceRecordset)
            End If
        End If
        If Not targetRecordset Is Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                closeFlag = True
                mGlob.CloseRecordset(targetRecordset, closeFlag)
            Else
                mGlob.CloseRecordsetEx(targetRecordset)
            End If
        End If
        If Not sourceConnection Is Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(sourceConnection)
            Else
                mGlob.CloseDBConnectionEx(sourceConnection)
            End If
        End If
        If Not reportsConnection Is Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(reportsConnection)
            Else
                mGlob.CloseDBConnectionEx(reportsConnection)
            End If
        End If
    End Sub

End Class
