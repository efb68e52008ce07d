' Reads a scheduled revoke task's saved settings back from the database, with one query per
' settings table, keyed on the task name. Each of the four routines follows the same sequence:
' open a connection for the active backend, open a forward-only recordset on the matching table,
' walk every row, then close the recordset and connection with that backend's close helpers.
' Access uses bare table names, while the other backend prefixes each table with
' GetSQLTablesName() and the resource name. Results go back through ByRef arguments, and errors
' are logged rather than raised, so callers see whatever was filled before a failure.
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Appends each distinct, non-null Permissions value from the task's rows to lstpermissions.
    ''' The list is not cleared first, so entries the caller already holds stay, and a value already
    ''' present is not added again; strReportID takes no part in the query.
    ''' </summary>
    Public Sub LoadPermissionsforRevokeTaskScheduler(ByRef lstpermissions As List(Of String), ByVal strTaskName As String, strReportID As String, strDBName As String, strResName As String)
        Dim blnIsOKd As Boolean
        Dim cnReportPermission As Object = Nothing
        Dim rsReportPermission As Object = Nothing
        blnIsOKd = False
        Dim IsOpen As Boolean = False
        Dim strPermissions As String
        Try
            ' ADConnectionManager.BackEndDatabase chooses both the open and the close helpers, and
            ' the same test is repeated in Finally so that a connection opened by one backend's
            ' helper is closed by that same backend's helper.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnReportPermission = CreateObject("ADODB.Connection")
                blnIsOKd = OpenConnection(cnReportPermission, strDBName)
            Else
                blnIsOKd = OpenDBConnectionEx(cnReportPermission, strDBName)
            End If
            ' When no connection opens, nothing is queried and the list is left as the caller
            ' passed it.
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsReportPermission = CreateObject("ADODB.Recordset")
                    ' Access stores the table under its bare name; the task name passes through
                    ' Quotes to form the WHERE literal.
                    IsOpen = OpenRecordSet(rsReportPermission, "Select * from [tblRevokeManagerPermissions] where [TaskName]=" & Quotes(strTaskName), cnReportPermission, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' For the other backend the table name is built from GetSQLTablesName(), then
                    ' strResName, then the base name, all inside one pair of brackets; with a
                    ' prefix P and resource name R the query reads from
                    ' [PRtblRevokeManagerPermissions].
                    IsOpen = mGlob.OpenRecordsetEx(cnReportPermission, rsReportPermission, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerPermissions] where [TaskName]=" & Quotes(strTaskName))
                End If
                If IsOpen Then
                    ' Rows are read in order on a forward-only cursor, so MoveNext must run on
                    ' every pass, including rows skipped for a null value, or the loop would never
                    ' reach EOF.
                    While Not rsReportPermission.EOF
                        If Not IsDBNull(rsReportPermission("Permissions").value) Then
                            strPermissions = rsReportPermission("Permissions").value.ToString
                            ' Contains uses default string equality, so values that differ only in
                            ' letter case count as separate entries.
                            If Not lstpermissions.Contains(rsReportPermission("Permissions").value.ToString) Then
                                lstpermissions.Add(rsReportPermission("Permissions").Value)
                            End If
                        End If
                        rsReportPermission.MoveNext()
                    End While
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the details of the caught exception; nothing is
            ' rethrown, so the list may hold only the rows read before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadPermissionsforRevokeTaskScheduler")
        Finally
            ' Each close is guarded by the flag set when its open succeeded, so an object that
            ' never opened is never closed.
            If IsOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsReportPermission, True)
                Else
                    CloseRecordsetEx(rsReportPermission)
                End If
            End If
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnReportPermission)
                Else
                    CloseDBConnectionEx(cnReportPermission)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills AceType with the distinct, non-null Name values stored for the task, appending to
    ''' whatever the list already holds. The recordset and connection are closed inside the Try
    ''' body, after the loop.
    ''' </summary>
    Public Sub LoadAceTypeListForRevokeTaskScheduler(ByRef AceType As List(Of String), ByVal strTaskName As String, strReportID As String, strDBName As String, strResName As String)
        Dim blnIsOKd As Boolean
        Dim cnPermission As Object = Nothing
        Dim rsPermission As Object = Nothing
        blnIsOKd = False
        Dim IsOpen As Boolean = False
        Dim strAcetype As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnPermission = CreateObject("ADODB.Connection")
                blnIsOKd = OpenConnection(cnPermission, strDBName)
            Else
                blnIsOKd = OpenDBConnectionEx(cnPermission, strDBName)
            End If
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsPermission = CreateObject("ADODB.Recordset")
                    IsOpen = OpenRecordSet(rsPermission, "Select * from [tblRevokeManagerAceTypes] where [TaskName]=" & Quotes(strTaskName), cnPermission, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsOpen = mGlob.OpenRecordsetEx(cnPermission, rsPermission, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAceTypes] where [TaskName]=" & Quotes(strTaskName))
                End If
                If IsOpen Then
                    While Not rsPermission.EOF
                        ' The text is taken before the null test, but it is stored only once the
                        ' IsDBNull check passes, so null names never reach the list.
                        strAcetype = rsPermission("Name").value.ToString
                        If Not IsDBNull(rsPermission("Name").value) Then
                            If Not AceType.Contains(strAcetype) Then
                                AceType.Add(strAcetype)
                            End If
                        End If
                        rsPermission.MoveNext()
                    End While
                    ' The recordset is closed only when it opened, using the helper that matches
                    ' the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsPermission, True)
                    Else
                        CloseRecordsetEx(rsPermission)
                    End If
                End If
                ' The connection is closed here only inside the blnIsOKd branch, so a connection
                ' that failed to open is not closed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnPermission)
                Else
                    CloseDBConnectionEx(cnPermission)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAceTypeListForRevokeTaskScheduler")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the task's revoke options and sets each ByRef flag to True only when its column holds
    ''' Y. Every row overwrites all nine flags, so when a task has several rows the last row read
    ''' wins, and with no rows the flags keep the values the caller passed in.
    ''' </summary>
    Public Sub LoadSelectedRevokeOptionsForTaskScheduler(ByRef RemoveSelectedAccount As Boolean, _
    ByRef RemoveAllAccount As Boolean, _
    ByRef RemoveAllAccountoption As Boolean, _
    ByRef RemoveSelectedAccountoption As Boolean, _
    ByRef RemoveAllPermissions As Boolean, _
    ByRef RemoveSelectedPermissions As Boolean, _
    ByRef ExactPermisison As Boolean, _
    ByRef RevokeOrphanedAccount As Boolean, _
    ByVal strTaskName As String, _
    strReportID As String, _
    strDBName As String, _
    strResName As String, _
    ByRef ReplacePermissions As Boolean)
        Dim blnIsOKd As Boolean
        Dim cnReportPermission As Object = Nothing
        Dim rsReportPermission As Object = Nothing
        blnIsOKd = False
        Dim IsOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnReportPermission = CreateObject("ADODB.Connection")
                blnIsOKd = OpenConnection(cnReportPermission, strDBName)
            Else
                blnIsOKd = OpenDBConnectionEx(cnReportPermission, strDBName)
            End If
            ' If the connection does not open, every flag keeps its incoming value.
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsReportPermission = CreateObject("ADODB.Recordset")
                    IsOpen = OpenRecordSet(rsReportPermission, "Select * from [tblRevokeManageroptions] where [TaskName]=" & Quotes(strTaskName), cnReportPermission, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsOpen = mGlob.OpenRecordsetEx(cnReportPermission, rsReportPermission, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManageroptions] where [TaskName]=" & Quotes(strTaskName))
                End If
                If IsOpen Then
                    While Not rsReportPermission.EOF
                        ' A stored Y sets the flag to True, while N or any other text sets it to
                        ' False; IIf returns an Object that is converted back to Boolean on
                        ' assignment.
                        RemoveSelectedAccount = IIf(rsReportPermission("RevokeSelectedAccount").Value.ToString = "Y", True, False)
                        RemoveAllAccount = IIf(rsReportPermission("RevokeAllAccount").Value.ToString = "Y", True, False)
                        RemoveAllAccountoption = IIf(rsReportPermission("RevokeAllAccountsoption").Value.ToString = "Y", True, False)
                        RemoveSelectedAccountoption = IIf(rsReportPermission("RevokeSelectedAccountsoption").Value.ToString = "Y", True, False)
                        RemoveAllPermissions = IIf(rsReportPermission("RevokeAllPermissions").Value.ToString = "Y", True, False)
                        RemoveSelectedPermissions = IIf(rsReportPermission("RevokeSelectedPermissions").Value.ToString = "Y", True, False)
                        ExactPermisison = IIf(rsReportPermission("ExactPermissionMode").Value.ToString = "Y", True, False)
                        RevokeOrphanedAccount = IIf(rsReportPermission("RevokeOrphanedAccount").Value.ToString = "Y", True, False)
                        ReplacePermissions = IIf(rsReportPermission("ReplacePermissions").Value.ToString = "Y", True, False)
                        rsReportPermission.MoveNext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsReportPermission, True)
                    Else
                        CloseRecordsetEx(rsReportPermission)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnReportPermission)
                Else
                    CloseDBConnectionEx(cnReportPermission)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSelectedRevokeOptionsForTaskScheduler")
        End Try
    End Sub
    ''' <summary>
    ''' Loads the task's folder-depth settings: four Y/N switches for how the revoke applies
    ''' relative to a subfolder level, the level number itself and the revoke suffix. As in the
    ''' options loader, each row overwrites every output, so the last row wins, and when there are
    ''' no rows the caller's values are left unchanged.
    ''' </summary>
    Public Sub LoadRevokeFolderLevelsForTaskScheduler(ByRef ApplyUpto As Boolean, _
    ByRef ApplyOnlyon As Boolean, _
    ByRef ApplyAfter As Boolean, _
    ByRef ApplyLeafNodes As Boolean, _
    ByRef SubfolderLevel As Integer, _
    ByRef RevokeSuffix As String, _
    ByVal strTaskName As String, _
    strReportID As String, _
    strDBName As String, _
    strResName As String)
        Dim blnIsOKd As Boolean
        Dim cnReportPermission As Object = Nothing
        Dim rsReportPermission As Object = Nothing
        blnIsOKd = False
        Dim IsOpen As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnReportPermission = CreateObject("ADODB.Connection")
                blnIsOKd = OpenConnection(cnReportPermission, strDBName)
            Else
                blnIsOKd = OpenDBConnectionEx(cnReportPermission, strDBName)
            End If
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsReportPermission = CreateObject("ADODB.Recordset")
                    IsOpen = OpenRecordSet(rsReportPermission, "Select * from [tblRevokeManagerFolderLevels] where [TaskName]=" & Quotes(strTaskName), cnReportPermission, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsOpen = mGlob.OpenRecordsetEx(cnReportPermission, rsReportPermission, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerFolderLevels] where [TaskName]=" & Quotes(strTaskName))
                End If
                If IsOpen Then
                    While Not rsReportPermission.EOF
                        ' Here the field value is compared with Y directly rather than through
                        ' ToString, so the comparison relies on late binding of the Object value;
                        ' a Y sets the switch to True.
                        ApplyUpto = IIf(rsReportPermission("ApplyUptoNlevel").Value = "Y", True, False)
                        ApplyOnlyon = IIf(rsReportPermission("ApplyonNlevel").Value = "Y", True, False)
                        ApplyAfter = IIf(rsReportPermission("ApplyafterNlevel").Value = "Y", True, False)
                        ApplyLeafNodes = IIf(rsReportPermission("ApplyLeafNodes").Value = "Y", True, False)
                        ' Subfolderlevel and RevokeSuffix are assigned straight from the fields,
                        ' so the Object values are converted to Integer and String on assignment;
                        ' a failed conversion goes to the Catch and leaves any later outputs as
                        ' they were.
                        SubfolderLevel = rsReportPermission("Subfolderlevel").Value
                        RevokeSuffix = rsReportPermission("RevokeSuffix").Value
                        rsReportPermission.MoveNext()
                    End While
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadRevokeFolderLevelsForTaskScheduler")
        Finally
            ' The Finally block closes whatever opened, even when reading a row throws, using the
            ' same flag guards as the permission loader.
            If IsOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsReportPermission, True)
                Else
                    CloseRecordsetEx(rsReportPermission)
                End If
            End If
            If blnIsOKd Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnReportPermission)
                Else
                    CloseDBConnectionEx(cnReportPermission)
                End If
            End If
        End Try
    End Sub
End Module
End Namespace
