' Saves the replace wizard's per-task level and account choices, and moves host settings and host
' lists from one task name to another. The work runs against either an Access or a SQL Server back
' end, as chosen by ADConnectionManager.BackEndDatabase. Each method picks its database by name
' through StartupModule.GObj_DataHandler and opens an ADO connection. It then does its write and
' closes what it opened with the helper that matches the back end. The two save methods delete the
' task's stored row before adding a new one, and the four update methods retarget rows keyed by
' the _copyFromAccount field. Errors are caught and logged, not raised to the caller.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmReplacePermissionsWizard
        Inherits Form

        ''' <summary>
        ''' Stores the replace-level checkboxes, the sub-folder level and the suffix for one task as
        ''' a single new row. The ByRef arguments are only read here, so the caller's variables keep
        ''' their values.
        ''' </summary>
        Private Sub SaveReplaceLevels(ByVal Taskname As String, ByRef vChkReplaceFromUpto As Boolean, ByRef vChkReplaceFromOnlyon As Boolean, ByRef vChkReplaceFromAfter As Boolean, ByRef vChkReplaceLeafnodeObjects As Boolean, ByRef vNoAcl As Integer, ByRef ReplaceSuffix As String)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing, FieldValue1 As String

            bCheck1 = False
            Dim strRFROMUPTO As String = String.Empty
            Dim strRFROMONLYON As String = String.Empty
            Dim strRFROMAFTER As String = String.Empty
            Dim strRLEAFNODEOBJECTS As String = String.Empty
            Dim strNoADI As Integer
            FieldValue1 = String.Empty
            Try

                ' Any backend other than Access takes the SQL Server path here, which uses the
                ' "PermissionManager"-prefixed table and the single SQL database name.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Rows for this task are removed first, so saving the same task twice replaces
                    ' its stored levels instead of adding a second row.
                    ReportHelpers.DeleteTableRows("tblReplaceLevels", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Taskname))
                    cn = CreateObject("ADODB.Connection")
                    ' bCheck1 gates everything below: if the connection does not open, nothing is
                    ' written, and the delete above has still taken effect.
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                Else
                    ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceLevels]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Taskname))
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                End If

                If bCheck1 Then
                    ' Nested Try/Finally blocks make sure the recordset is closed before the
                    ' connection, even when AddNew or Update throws.
                    Try
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rs = CreateObject("ADODB.Recordset")
                        ' The always-false "where 1=2" filter returns no rows but keeps the
                        ' table's columns, so AddNew can append without loading existing data.
                        bCheck1 = ReportHelpers.OpenRecordSet(rs, "Select * from [tblReplaceLevels] where 1=2", cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    Else
                        bCheck1 = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblReplaceLevels] where 1=2")
                    End If

                    If bCheck1 Then
                        Try
                        ' Each Boolean is stored as a one-letter flag, so True becomes "Y" and
                        ' False becomes "N". For example, (True, False, True, False) is saved as
                        ' Y, N, Y, N in the four Replace columns.
                        strRFROMUPTO = IIf(vChkReplaceFromUpto, "Y", "N")
                        strRFROMONLYON = IIf(vChkReplaceFromOnlyon, "Y", "N")
                        strRFROMAFTER = IIf(vChkReplaceFromAfter, "Y", "N")
                        strRLEAFNODEOBJECTS = IIf(vChkReplaceLeafnodeObjects, "Y", "N")
                        ' The ACL count is written to the SubFolderLevel column as an integer,
                        ' unchanged.
                        strNoADI = vNoAcl
                        FieldValue1 = ReplaceSuffix
                        Err.Clear()
                        If Err.Number = 0 Then
                            ' The new row exists only in the recordset until Update is called, and
                            ' all seven fields must be set before then.
                            rs.AddNew()
                            rs("TaskName") = Taskname
                            rs("ReplaceUpto") = strRFROMUPTO
                            rs("ReplaceOnlyon") = strRFROMONLYON
                            rs("ReplaceAfter") = strRFROMAFTER
                            rs("ReplaceLeafnodes") = strRLEAFNODEOBJECTS
                            rs("SubFolderLevel") = strNoADI
                            rs("ReplaceSuffix") = FieldValue1
                            rs.Update()
                        End If
                        Finally
                        ' The close helper must match the way the recordset was opened: the Access
                        ' path used ReportHelpers.OpenRecordSet, and the other path used
                        ' mGlob.OpenRecordsetEx.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(rs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(rs)
                        End If
                        End Try
                    End If
                    Finally
                    ' The connection is closed with the helper that pairs with the one that opened
                    ' it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                    End Try
                End If
            Catch ex As Exception
                ' The exception is swallowed after logging, so callers cannot tell whether the row
                ' was saved.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveReplaceLevels")
            End Try
        End Sub

        ''' <summary>
        ''' Saves the two account-replacement checkboxes for a task as Y/N flags, with the same
        ''' delete-then-insert sequence as SaveReplaceLevels but against the replace-options table.
        ''' </summary>
        Private Sub SaveReplaceOptions(ByVal Taskname As String, ByRef vChkReplaceExistaccount As Boolean, ByRef vChkReplaceNewaccount As Boolean)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing
            Dim strReplaceexistAccount As String = String.Empty
            Dim strReplaceNewAccount As String = String.Empty
            bCheck1 = False
            Try

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.DeleteTableRows("tblReplaceoptions", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Taskname))
                    cn = CreateObject("ADODB.Connection")
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                Else
                    ' On the SQL Server path, the task's rows are cleared from the prefixed
                    ' options table before the new row is inserted.
                    ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceoptions]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Taskname))
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                End If

                If bCheck1 Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rs = CreateObject("ADODB.Recordset")
                        ' The empty result from "where 1=2" gives a schema-only recordset that
                        ' serves only as the target for AddNew.
                        bCheck1 = ReportHelpers.OpenRecordSet(rs, "Select * from [tblReplaceoptions] where 1=2", cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    Else
                        bCheck1 = mGlob.OpenRecordsetEx(cn, rs, "Select * from [PermissionManagertblReplaceoptions] where 1=2")
                    End If

                    If bCheck1 Then
                        ' True maps to "Y" and False to "N". For example, keeping the existing
                        ' account but not adding a new one stores ReplaceExistAccount = "Y" and
                        ' ReplaceNewAccount = "N".
                        strReplaceexistAccount = IIf(vChkReplaceExistaccount, "Y", "N")
                        strReplaceNewAccount = IIf(vChkReplaceNewaccount, "Y", "N")
                        Err.Clear()
                        If Err.Number = 0 Then
                            rs.AddNew()
                            rs("TaskName") = Taskname
                            rs("ReplaceExistAccount") = strReplaceexistAccount
                            rs("ReplaceNewAccount") = strReplaceNewAccount
                            rs.Update()
                        End If
                        ' Closing happens inline here, so this step and the connection close below
                        ' are reached only when no exception is raised first.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(rs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(rs)
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                End If
            Catch ex As Exception
                ' The log label here is "SaveReplaceoption", which is worth knowing when searching
                ' the log for this method.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveReplaceoption")
            End Try
        End Sub

        ''' <summary>
        ''' Renames every Power Search host-input-settings row that carries the _copyFromAccount
        ''' task to newTaskname. It does this by editing rows one at a time through an updatable
        ''' recordset.
        ''' </summary>
        Private Sub UpdateHostSettingsForSearchReports(ByVal oldTaskname As String, ByVal newTaskname As String)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing
            bCheck1 = False
            Dim bcheck As Boolean = False
            Try
                ' If the backend is neither Access nor SQL Server, bCheck1 stays False and the
                ' method does nothing.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    cn = CreateObject("ADODB.Connection")
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Power Search"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                End If

                If bCheck1 Then
                    Try
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rs = CreateObject("ADODB.Recordset")
                        ' Rows are chosen by the form field _copyFromAccount, not by a method
                        ' argument, so that field must hold the source task name before this is
                        ' called.
                        bcheck = ReportHelpers.OpenRecordSet(rs, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount), cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        bcheck = mGlob.OpenRecordsetEx(cn, rs, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount))
                    End If

                    If bcheck Then
                        Try
                        ' Each matching row is renamed in place and then the cursor moves forward.
                        ' For example, two rows for task "A" both end up with newTaskname, and no
                        ' rows means the loop body never runs.
                        Do While Not rs.EOF
                            rs("TaskName") = newTaskname
                            rs.Update()
                            rs.MoveNext()
                        Loop
                        Finally
                        ' The recordset is closed in Finally so a failed Update does not leave it
                        ' open when the outer Finally closes the connection.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(rs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(rs)
                        End If
                        End Try
                    End If
                    Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                    End Try
                End If
            Catch ex As Exception
                ' Failures are logged and swallowed, so the caller continues even if some rows
                ' were not renamed.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "UpdateHostSettingsForSearchReports")
            End Try
        End Sub

        ''' <summary>
        ''' Moves the replace wizard's own host-input-settings rows from _copyFromAccount to
        ''' newTaskname with a single UPDATE statement, without a recordset.
        ''' </summary>
        Private Sub UpdateReplaceHostSettingsForSearchReports(ByVal oldTaskname As String, ByVal newTaskname As String)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing
            Dim tablename As String = String.Empty, SQLStr As String = String.Empty
            bCheck1 = False
            Dim bcheck As Boolean = False
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    cn = CreateObject("ADODB.Connection")
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                    ' On Access, the table name is used unprefixed, and both names pass through
                    ' mGlob.Quotes before being joined into the statement.
                    SQLStr = "Update [tblReplaceReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskname) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                    ' On SQL Server, the table name is built from the resource prefix that
                    ' GetTableResName returns for "Permission Manager" plus the base table name.
                    tablename = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
                    SQLStr = "Update [" & tablename & "tblReplaceReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskname) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount)
                End If

                ' The statement is built before the connection check, but it runs only if the
                ' connection opened.
                If bCheck1 Then
                    Try
                    ' One Execute renames every matching row at once, and a match count of zero is
                    ' not treated as an error.
                    cn.Execute(SQLStr)
                    Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                    End Try
                End If
            Catch ex As Exception
                ' This method logs under the label "UpdateHostSettingsForSearchReports", so its
                ' entries share that label with the Power Search version.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "UpdateHostSettingsForSearchReports")
            End Try
        End Sub

        ''' <summary>
        ''' Renames the Power Search host-list rows for _copyFromAccount to newTaskname by walking
        ''' an updatable recordset.
        ''' </summary>
        Private Sub UpdateServersForSearchReports(ByVal oldTaskname As String, ByVal newTaskname As String)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing
            bCheck1 = False
            Dim bcheck As Boolean = False
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    cn = CreateObject("ADODB.Connection")
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Power Search"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                End If

                If bCheck1 Then

                    Dim SQLStr As String
                    ' SQLStr is built here, but the renaming below goes through the recordset loop
                    ' rather than this statement.
                    SQLStr = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskname) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount)

                    ' The select uses the same _copyFromAccount filter as the other rename
                    ' methods, so all of them move the same source task.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rs = CreateObject("ADODB.Recordset")
                        bcheck = ReportHelpers.OpenRecordSet(rs, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount), cn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        bcheck = mGlob.OpenRecordsetEx(cn, rs, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount))
                    End If
                    If bcheck Then
                        ' Each matched row gets newTaskname and is saved before the cursor
                        ' advances, and an empty result skips the loop.
                        Do While Not rs.EOF
                            rs("TaskName") = newTaskname
                            rs.Update()
                            rs.MoveNext()
                        Loop
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            ReportHelpers.CloseRecordset(rs, True)
                        Else
                            ReportHelpers.CloseRecordsetEx(rs)
                        End If
                    End If
                    ' The connection close is reached only after the recordset work completes
                    ' without an exception.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                End If
            Catch ex As Exception
                ' Failures are logged under this method's own name and then swallowed.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "UpdateServersForSearchReports")
            End Try
        End Sub

        ''' <summary>
        ''' Moves the replace wizard's host-list rows from _copyFromAccount to newTaskname in the
        ''' Permission Manager database with one UPDATE statement.
        ''' </summary>
        Private Sub UpdateReplaceServersForSearchReports(ByVal oldTaskname As String, ByVal newTaskname As String)
            Dim bCheck1 As Boolean, cn As Object = Nothing, rs As Object = Nothing, SQLStr As String = String.Empty
            Dim tablename As String = String.Empty
            bCheck1 = False
            Dim bcheck As Boolean = False
            Try
                ' Only Access and SQL Server are handled; for any other backend, bCheck1 stays
                ' False and no statement runs.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    cn = CreateObject("ADODB.Connection")
                    bCheck1 = ReportHelpers.OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                    SQLStr = "Update [tblReplaceHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskname) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bCheck1 = ReportHelpers.OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                    ' The SQL Server table name is the "Permission Manager" resource prefix
                    ' followed by the base table name.
                    tablename = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
                    SQLStr = "Update [" & tablename & "tblReplaceHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskname) & "where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_copyFromAccount)
                End If

                If bCheck1 Then

                    Try
                    ' The connection is closed in Finally, so a failing UPDATE still releases it
                    ' before the outer Catch logs the error.
                    cn.Execute(SQLStr)
                    Finally
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(cn)
                    Else
                        ReportHelpers.CloseDBConnectionEx(cn)
                    End If
                    End Try
                End If
            Catch ex As Exception
                ' Errors from this method are logged under "UpdateServersForSearchReports", the
                ' same label the Power Search host-list method uses.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "UpdateServersForSearchReports")
            End Try
        End Sub

    End Class
End Namespace
