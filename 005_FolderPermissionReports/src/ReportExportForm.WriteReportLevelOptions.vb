' Copies the report-level option rows for the current task and report from a source store into the
' reports database. The backend setting in DataAccessHelper.BackEndDatabase picks either MS Access
' or SQL helpers from mGlob, and that same test is repeated at every open and close so each object
' is released by the helper family that opened it. The method opens two connections and two
' recordsets, copies every matching source row field by field into the target, and then closes the
' recordsets before the connections. A second cleanup pass at the end runs whatever the earlier
' flags were.
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mGlob


Partial Class ReportExportForm
    
    Inherits System.Windows.Forms.Form
    
    ''' <summary>
    ''' Selects rows by _taskName and by the "Report Name" value of _reportSource. It returns
    ''' nothing and reports no failure to the caller.
    ''' </summary>
    Private Sub WriteReportLevelOptions()
        ' With errors resumed, a failing statement is skipped and the next one runs. A missing
        ' column or a failed open therefore never stops the method, and the Boolean flags below
        ' are the only record of what succeeded.
        On Error Resume Next
        ' Each connection and each recordset has its own flag. The nested checks further down read
        ' these flags to decide both whether to copy and what to close.
        Dim isSourceConnected As Boolean
        Dim sourceConnection As Object = Nothing
        Dim isTargetConnected As Boolean
        Dim targetConnection As Object = Nothing
        Dim targetRecordset, sourceRecordset As Object
        sourceRecordset = Nothing
        targetRecordset = Nothing
        Dim isSourceOpened As Boolean
        Dim isTargetOpened As Boolean

        isSourceConnected = False
        isSourceOpened = False
        isTargetConnected = False
        isTargetOpened = False

        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On Access, the source is the NTFSSAInfo.src file found through CurrentPath, and the
            ' target is the database that _dataHandler names for "Reports".
            isSourceConnected = mGlob.OpenConnection(sourceConnection, CurrentPath("NTFSSAInfo.src", True))
            isTargetConnected = mGlob.OpenConnection(targetConnection, _dataHandler.DbName("Reports"))

            ' The source cursor is forward-only and read-only because it is only walked once with
            ' MoveNext. The target uses an optimistic, server-side cursor so that AddNew and
            ' Update can write rows.
            isSourceOpened = mGlob.OpenRecordSet(sourceRecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE TaskName = " & mGlob.Quotes(_taskName) & _
                            " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), sourceConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)

            ' The condition 1=2 is never true, so this opens an empty recordset that still carries
            ' the table's columns. New rows can then be appended without reading any existing
            ' data.
            isTargetOpened = mGlob.OpenRecordSet(targetRecordset, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", targetConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
        Else
            isSourceConnected = mGlob.OpenDBConnectionEx(sourceConnection, GetSQLDBName())
            isTargetConnected = mGlob.OpenDBConnectionEx(targetConnection, _dataHandler.SingleSQLDbName("Reports"))

            ' On SQL, the source table name is the GetSQLTablesName prefix followed by "Info" and
            ' then the table name.
            isSourceOpened = mGlob.OpenRecordsetEx(sourceConnection, sourceRecordset, "SELECT * FROM [" & GetSQLTablesName() & _
                              "InfotblFolderPermReportLevelOptions] WHERE TaskName = " & mGlob.Quotes(_taskName) & _
                              " AND ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))

            ' The target table name joins the same prefix with the _dataHandler task name and
            ' timestamp strings, so which table receives the rows depends on those two values.
            isTargetOpened = mGlob.OpenRecordsetEx(targetConnection, targetRecordset, "SELECT * FROM [" & GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] WHERE 1=2")
        End If

        ' Rows are copied only when both connections and both recordsets opened. Each nesting
        ' level closes only what was opened at or inside it.
        If isSourceConnected = True Then
            If isTargetConnected = True Then
                If isSourceOpened = True Then
                    If isTargetOpened = True Then
                        ' Every source row becomes one new target row. For example, three matching
                        ' source rows give three AddNew and Update pairs. Each column name must
                        ' exist in both tables; if one is missing, the error is resumed and that
                        ' field stays unset while the row is still saved.
                        While (Not sourceRecordset.EOF)
                            targetRecordset.AddNew()
                            targetRecordset("TaskName").Value = sourceRecordset("TaskName").Value
                            targetRecordset("ReportID").Value = sourceRecordset("ReportID").Value
                            targetRecordset("Hide Identical Permissions").Value = sourceRecordset("Hide Identical Permissions").Value
                            targetRecordset("Include Membership").Value = sourceRecordset("Include Membership").Value
                            targetRecordset("Include SID").Value = sourceRecordset("Include SID").Value
                            targetRecordset("CanValidate").Value = sourceRecordset("CanValidate").Value
                            targetRecordset("SkipCollection").Value = sourceRecordset("SkipCollection").Value
                            targetRecordset("ValdSMTPServer").Value = sourceRecordset("ValdSMTPServer").Value
                            targetRecordset("ValdMailBody").Value = sourceRecordset("ValdMailBody").Value
                            targetRecordset("ValdMailSubject").Value = sourceRecordset("ValdMailSubject").Value
                            targetRecordset("ValdFromAddress").Value = sourceRecordset("ValdFromAddress").Value
                            targetRecordset("ValdToAddress").Value = sourceRecordset("ValdToAddress").Value
                            targetRecordset("CanHighlight").Value = sourceRecordset("CanHighlight").Value
                            targetRecordset("ErrorDetails").Value = sourceRecordset("ErrorDetails").Value
                            targetRecordset("PermissionDetails").Value = sourceRecordset("PermissionDetails").Value
                            targetRecordset("AccountDetails").Value = sourceRecordset("AccountDetails").Value
                            targetRecordset("IncludeErrors").Value = sourceRecordset("IncludeErrors").Value
                            targetRecordset("ExcludeInheritance").Value = sourceRecordset("ExcludeInheritance").Value
                            targetRecordset("FilterConditions").Value = sourceRecordset("FilterConditions").value
                            targetRecordset("CustomFields").Value = sourceRecordset("CustomFields").Value
                            targetRecordset("Include Member").Value = sourceRecordset("Include Member").Value
                            targetRecordset("Unknown").Value = sourceRecordset("Unknown").Value
                            targetRecordset("Disabled").Value = sourceRecordset("Disabled").Value
                            targetRecordset("Expired").Value = sourceRecordset("Expired").Value
                            targetRecordset("Include Files").value = sourceRecordset("Include Files").value
                            targetRecordset("IsGridGrouping").value = sourceRecordset("IsGridGrouping").value

                            ' Update writes the new row before MoveNext advances. MoveNext is what
                            ' eventually makes EOF true and ends the loop.
                            targetRecordset.Update()
                            sourceRecordset.MoveNext()
                        End While
                        ' The Access helper receives True and the SQL helper receives only the
                        ' recordset, matching the helpers that opened it.
                        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            mGlob.CloseRecordset(targetRecordset, True)
                        Else
                            mGlob.CloseRecordsetEx(targetRecordset)
                        End If
                    End If

                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        mGlob.CloseRecordset(sourceRecordset, True)
                    Else
                        mGlob.CloseRecordsetEx(sourceRecordset)
                    End If
                End If

                ' The target connection is closed before the source connection.
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mGlob.CloseConnection(targetConnection)
                Else
                    mGlob.CloseDBConnectionEx(targetConnection)
                End If
            End If

            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(sourceConnection)
            Else
                mGlob.CloseDBConnectionEx(sourceConnection)
            End If
        End If

        ' This pass runs outside the flag checks, so recordsets and connections that were assigned
        ' but failed partway still go through the close helpers. Any error raised by closing an
        ' object a second time is resumed.
        If sourceRecordset IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(targetRecordset, True)
            Else
                mGlob.CloseRecordsetEx(targetRecordset)
            End If
        End If

        If targetRecordset IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(sourceRecordset, True)
            Else
                mGlob.CloseRecordsetEx(sourceRecordset)
            End If
        End If

        ' The connections are closed last, after both recordsets, in the same source-then-target
        ' order as the checks above.
        If sourceConnection IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(sourceConnection)
            Else
                mGlob.CloseDBConnectionEx(sourceConnection)
            End If
        End If

        If targetConnection IsNot Nothing Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(targetConnection)
            Else
                mGlob.CloseDBConnectionEx(targetConnection)
            End If
        End If
    End Sub

End Class
