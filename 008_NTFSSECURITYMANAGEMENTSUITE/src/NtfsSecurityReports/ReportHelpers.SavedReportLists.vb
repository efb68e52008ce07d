' Reads the saved search reports for five permission operations (revoke CAP, apply CAP, copy,
' replace and revoke) from the permission manager database. Each one returns them as a task name
' to description dictionary. Each function follows the same sequence: it checks
' ADConnectionManager.BackEndDatabase to choose either an Access connection opened through ADODB
' or the SQL path through the Ex helpers, then makes a forward-only read of one table. It copies
' rows into a new dictionary, skipping the unsaved search entry, and then closes the recordset and
' connection with the helpers for that same backend. The backend setting is read again before each
' open and close, so it has to stay the same for the whole call. Exceptions are logged, not
' raised, and whatever dictionary has been built is returned.
Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' Takes the key used to look up database names: DbName gives the Access database for it and
    ''' SingleSQLDbName the SQL database. A connection or query that fails only yields a False
    ''' result, so the loop is skipped and an empty dictionary comes back.
    ''' </summary>
    Public Function LoadSavedReportsforRevokeCAP(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' Purpose : Returns the Saved Search Reports (task name and description), except the unsaved search


        Dim SearchReportCN As Object
        Dim connect As Object
        Dim Success As Boolean
        Dim IsLoadSearchReportGetsSuccess As Boolean
        Dim dictstr As Dictionary(Of String, String)

        connect = Nothing
        SearchReportCN = Nothing

        ' Assigning Nothing to a Boolean stores False, so an open that never succeeds leaves the
        ' whole read skipped.
        Success = Nothing
        IsLoadSearchReportGetsSuccess = False

        ' Created before the Try so that the Return below never hands back Nothing, even when an
        ' exception is thrown before any row is read.
        dictstr = New Dictionary(Of String, String)

        Try

            ' Open the Connection and Recordset for Database
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' On the Access path the ADODB connection object is created first and then handed
                ' to OpenConnection to open.
                connect = CreateObject("ADODB.Connection")
                Success = OpenConnection(connect, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                ' Here connect is still Nothing, because no object is created before this call as
                ' it is in the Access branch. This path relies on OpenDBConnectionEx to provide
                ' the connection used by the later steps.
                Success = OpenDBConnectionEx(connect, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If Success Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SearchReportCN = CreateObject("ADODB.Recordset")
                    ' Access table names carry no prefix, while the SQL branch reads the same data
                    ' from a table whose name is prefixed with PermissionManager, so a new report
                    ' type needs both names. The forward-only cursor allows one pass, which is all
                    ' the loop below makes.
                    IsLoadSearchReportGetsSuccess = OpenRecordSet(SearchReportCN, "Select * from [tblRevokeCAPSearchReports]", connect, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsLoadSearchReportGetsSuccess = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connect, SearchReportCN, "Select * from [PermissionManagertblRevokeCAPSearchReports]")
                End If


                If IsLoadSearchReportGetsSuccess Then
                    ' Clears any error state the open helpers left in the VB Err object before
                    ' rows are read.
                    Err.Clear()
                    While Not SearchReportCN.Eof
                        ' Rows with a null TaskName are dropped because the task name becomes the
                        ' dictionary key.
                        If Not IsDBNull(SearchReportCN("TaskName").value) Then
                            ' Compares with invariant culture and ignores case, so a TaskName
                            ' matching UNSAVED_SEARCH in any casing is left out.
                            If Not String.Equals(SearchReportCN("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                ' Add throws when the key is already present, and the dictionary
                                ' compares keys case-sensitively: rows Audit and audit both go in,
                                ' but a second row named Audit throws. That jumps to the Catch,
                                ' skips the close calls below and returns only the rows read
                                ' before it.
                                dictstr.Add(SearchReportCN("TaskName").value, SearchReportCN("Description").value)
                            End If
                        End If
                        ' Sits outside both checks, so skipped rows still advance; without it Eof
                        ' is never reached and the loop does not end.
                        SearchReportCN.MoveNext()
                    End While
                    ' The close helper has to match the backend that opened the recordset, so the
                    ' same backend test is repeated here.
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(SearchReportCN, True)
                    Else
                        CloseRecordsetEx(SearchReportCN)
                    End If
                End If

                ' Reached whenever the connection opened, including when the query failed, so a
                ' failed query still releases the connection.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(connect)
                Else
                    CloseDBConnectionEx(connect)
                End If

            End If

        Catch exp As Exception
            ' VB fills Err from the caught exception, so Err.Number and Err.Description describe
            ' it; the last argument is the tag this function's entries carry in the log.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReportsforRevokeCAP")
        End Try
        ' Holds every row added before any failure, and is empty when nothing was read.
        Return dictstr
    End Function

    ''' <summary>
    ''' Same steps as the revoke CAP reader above, run against the apply CAP saved-report tables,
    ''' with the same result and failure rules.
    ''' </summary>
    Public Function LoadSavedReportsforApplyCAP(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' Purpose : Returns the Saved Search Reports (task name and description), except the unsaved search


        Dim SearchReportCN As Object
        Dim connect As Object
        Dim Success As Boolean
        Dim IsLoadSearchReportGetsSuccess As Boolean
        Dim dictstr As Dictionary(Of String, String)

        connect = Nothing
        SearchReportCN = Nothing

        Success = Nothing
        IsLoadSearchReportGetsSuccess = False

        dictstr = New Dictionary(Of String, String)

        Try

            ' Open the Connection and Recordset for Database
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connect = CreateObject("ADODB.Connection")
                Success = OpenConnection(connect, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Success = OpenDBConnectionEx(connect, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If Success Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SearchReportCN = CreateObject("ADODB.Recordset")
                    ' The Access table tblApplyCAPSearchReports and the SQL table
                    ' PermissionManagertblApplyCAPSearchReports are, with the log tag, the only
                    ' differences from the other readers.
                    IsLoadSearchReportGetsSuccess = OpenRecordSet(SearchReportCN, "Select * from [tblApplyCAPSearchReports]", connect, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsLoadSearchReportGetsSuccess = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connect, SearchReportCN, "Select * from [PermissionManagertblApplyCAPSearchReports]")
                End If


                If IsLoadSearchReportGetsSuccess Then
                    Err.Clear()
                    While Not SearchReportCN.Eof
                        If Not IsDBNull(SearchReportCN("TaskName").value) Then
                            If Not String.Equals(SearchReportCN("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                ' A duplicate task name in this table ends the read early, as in
                                ' the revoke CAP reader, skipping the close calls and returning a
                                ' partial dictionary.
                                dictstr.Add(SearchReportCN("TaskName").value, SearchReportCN("Description").value)
                            End If
                        End If
                        SearchReportCN.MoveNext()
                    End While
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(SearchReportCN, True)
                    Else
                        CloseRecordsetEx(SearchReportCN)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(connect)
                Else
                    CloseDBConnectionEx(connect)
                End If

            End If

        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReportsforApplyCAP")
        End Try
        Return dictstr
    End Function

    ''' <summary>
    ''' Copy variant of the same read, using tblCopySearchReports for Access and
    ''' PermissionManagertblCopySearchReports for SQL.
    ''' </summary>
    Public Function LoadSavedReportsforCopy(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' Purpose : Returns the Saved Search Reports (task name and description), except the unsaved search


        Dim SearchReportCN As Object
        Dim connect As Object
        Dim Success As Boolean
        Dim IsLoadSearchReportGetsSuccess As Boolean
        Dim dictstr As Dictionary(Of String, String)

        connect = Nothing
        SearchReportCN = Nothing

        Success = Nothing
        IsLoadSearchReportGetsSuccess = False

        dictstr = New Dictionary(Of String, String)

        Try

            ' Open the Connection and Recordset for Database
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connect = CreateObject("ADODB.Connection")
                Success = OpenConnection(connect, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                ' If this open fails nothing else runs, and the empty dictionary is returned
                ' without a log entry, since a False result is not an exception.
                Success = OpenDBConnectionEx(connect, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If Success Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SearchReportCN = CreateObject("ADODB.Recordset")
                    IsLoadSearchReportGetsSuccess = OpenRecordSet(SearchReportCN, "Select * from [tblCopySearchReports]", connect, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsLoadSearchReportGetsSuccess = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connect, SearchReportCN, "Select * from [PermissionManagertblCopySearchReports]")
                End If


                If IsLoadSearchReportGetsSuccess Then
                    Err.Clear()
                    While Not SearchReportCN.Eof
                        If Not IsDBNull(SearchReportCN("TaskName").value) Then
                            ' Example: rows Audit, a row matching UNSAVED_SEARCH in other casing,
                            ' and a row with a null TaskName yield one entry, Audit mapped to its
                            ' Description.
                            If Not String.Equals(SearchReportCN("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                dictstr.Add(SearchReportCN("TaskName").value, SearchReportCN("Description").value)
                            End If
                        End If
                        SearchReportCN.MoveNext()
                    End While
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(SearchReportCN, True)
                    Else
                        CloseRecordsetEx(SearchReportCN)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(connect)
                Else
                    CloseDBConnectionEx(connect)
                End If

            End If

        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReportsforCopy")
        End Try
        Return dictstr
    End Function

    ''' <summary>
    ''' Replace variant, reading tblReplaceSearchReports for Access or
    ''' PermissionManagertblReplaceSearchReports for SQL.
    ''' </summary>
    Public Function LoadSavedReportsforReplace(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' Purpose : Returns the Saved Search Reports (task name and description), except the unsaved search


        Dim SearchReportCN As Object
        Dim connect As Object
        Dim Success As Boolean
        Dim IsLoadSearchReportGetsSuccess As Boolean
        Dim dictstr As Dictionary(Of String, String)

        connect = Nothing
        SearchReportCN = Nothing

        Success = Nothing
        IsLoadSearchReportGetsSuccess = False

        dictstr = New Dictionary(Of String, String)

        Try

            ' Open the Connection and Recordset for Database
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connect = CreateObject("ADODB.Connection")
                Success = OpenConnection(connect, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Success = OpenDBConnectionEx(connect, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If Success Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SearchReportCN = CreateObject("ADODB.Recordset")
                    IsLoadSearchReportGetsSuccess = OpenRecordSet(SearchReportCN, "Select * from [tblReplaceSearchReports]", connect, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsLoadSearchReportGetsSuccess = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connect, SearchReportCN, "Select * from [PermissionManagertblReplaceSearchReports]")
                End If


                ' When the query fails the loop is skipped, but the connection below is still
                ' closed.
                If IsLoadSearchReportGetsSuccess Then
                    Err.Clear()
                    While Not SearchReportCN.Eof
                        If Not IsDBNull(SearchReportCN("TaskName").value) Then
                            If Not String.Equals(SearchReportCN("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                dictstr.Add(SearchReportCN("TaskName").value, SearchReportCN("Description").value)
                            End If
                        End If
                        SearchReportCN.MoveNext()
                    End While
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(SearchReportCN, True)
                    Else
                        CloseRecordsetEx(SearchReportCN)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(connect)
                Else
                    CloseDBConnectionEx(connect)
                End If

            End If

        Catch exp As Exception
            ' This function logs under the tag LoadSavedSearchReports, which has no operation
            ' suffix, unlike the tags of the other readers.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReports")
        End Try
        Return dictstr
    End Function

    ''' <summary>
    ''' Revoke variant, reading tblRevokeSearchReports or PermissionManagertblRevokeSearchReports;
    ''' it is distinct from the revoke CAP reader, whose tables differ.
    ''' </summary>
    Public Function LoadSavedReportsforRevoke(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        ' Purpose : Returns the Saved Search Reports (task name and description), except the unsaved search


        Dim SearchReportCN As Object
        Dim connect As Object
        Dim Success As Boolean
        Dim IsLoadSearchReportGetsSuccess As Boolean
        Dim dictstr As Dictionary(Of String, String)

        connect = Nothing
        SearchReportCN = Nothing

        Success = Nothing
        IsLoadSearchReportGetsSuccess = False

        dictstr = New Dictionary(Of String, String)

        Try

            ' Open the Connection and Recordset for Database
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connect = CreateObject("ADODB.Connection")
                Success = OpenConnection(connect, StartupModule.GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                Success = OpenDBConnectionEx(connect, StartupModule.GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If Success Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SearchReportCN = CreateObject("ADODB.Recordset")
                    IsLoadSearchReportGetsSuccess = OpenRecordSet(SearchReportCN, "Select * from [tblRevokeSearchReports]", connect, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    IsLoadSearchReportGetsSuccess = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connect, SearchReportCN, "Select * from [PermissionManagertblRevokeSearchReports]")
                End If


                If IsLoadSearchReportGetsSuccess Then
                    Err.Clear()
                    ' For an empty table Eof is true at once, and an empty dictionary is returned
                    ' after the normal cleanup.
                    While Not SearchReportCN.Eof
                        If Not IsDBNull(SearchReportCN("TaskName").value) Then
                            If Not String.Equals(SearchReportCN("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                dictstr.Add(SearchReportCN("TaskName").value, SearchReportCN("Description").value)
                            End If
                        End If
                        SearchReportCN.MoveNext()
                    End While
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(SearchReportCN, True)
                    Else
                        CloseRecordsetEx(SearchReportCN)
                    End If
                End If

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(connect)
                Else
                    CloseDBConnectionEx(connect)
                End If

            End If

        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReportsforRevoke")
        End Try
        ' Callers cannot tell an empty table from a failed connection or query, because both
        ' return an empty dictionary.
        Return dictstr
    End Function
End Module
End Namespace
