' Reads the settings saved for a Permission Manager copy task from the backend database, filtered
' by task name: the selected accounts, the source folders, the chosen source and the target
' folders. Every routine runs the same steps. It checks ADConnectionManager.BackEndDatabase, opens
' a connection, and opens a recordset on the task's rows. It then reads forward to EOF and closes
' the recordset before the connection, using the helper that matches the backend. Errors are
' logged through WriteToLog rather than thrown, so callers get partial or default results instead
' of an exception.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Permission Manager "

    ''' <summary>
    ''' Builds one string per matching row of tblCopyCheckedAccounts by joining Account Name, Access
    ''' Type and Rights with "--&gt;". ApplyTo is added as a fourth part only when it is not null,
    ''' so parts A, Allow, Read with a null ApplyTo give "A--&gt;Allow--&gt;Read". strReportName is
    ''' passed ByRef but only read. The list is created here, so callers always get a list; it is
    ''' empty when the backend is neither Access nor SQL Server, the connection fails or no row
    ''' matches.
    ''' </summary>
    Public Function GetSelectedAccountsForCopy(ByRef strReportName As String) As List(Of String)
        Dim _ObjConection As Object = Nothing
        Dim _ObjRecordset As Object = Nothing
        Dim _IsDbConnected As Boolean = False
        Dim _IsRecordsetOpened As Boolean = False
        Dim lstSelectedAccounts As List(Of String)
        lstSelectedAccounts = New List(Of String)
        Try
            ' The backend setting picks both the connection helper and the table name. Access
            ' opens the Permission Manager database through a late-bound ADODB connection, while
            ' SQL Server connects by a name built from NTFS_AUDITOR and the local computer name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _ObjConection = CreateObject("ADODB.Connection")
                _IsDbConnected = OpenConnection(_ObjConection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                _IsDbConnected = OpenDBConnectionEx(_ObjConection, NTFS_AUDITOR & "-" & My.Computer.Name)
            End If
            If _IsDbConnected = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    _ObjRecordset = CreateObject("ADODB.Recordset")
                    ' Access reads a forward-only, read-only recordset; the task name is joined
                    ' into the SQL text through Quotes rather than passed as a parameter.
                    _IsRecordsetOpened = OpenRecordSet(_ObjRecordset, "Select * from [tblCopyCheckedAccounts] where [TaskName] = " & Quotes(strReportName), _ObjConection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' The SQL Server table name carries the PermissionManager prefix written
                    ' literally here, while the other routines in this file build their prefix
                    ' through GetTableResName.
                    _IsRecordsetOpened = OpenRecordsetEx(_ObjConection, _ObjRecordset, "Select * from [PermissionManagertblCopyCheckedAccounts] where [TaskName] = " & Quotes(strReportName))
                End If
                If _IsRecordsetOpened Then
                    ' Both branches advance the cursor; dropping either MoveNext would loop
                    ' forever on the same row.
                    Do While Not _ObjRecordset.EOF
                        If Not IsDBNull(_ObjRecordset("ApplyTo").Value) Then
                            lstSelectedAccounts.Add(CStr(_ObjRecordset("Account Name").Value + "-->" + _ObjRecordset("Access Type").Value + "-->" + _ObjRecordset("Rights").Value + "-->" + _ObjRecordset("ApplyTo").Value))
                            _ObjRecordset.MoveNext()
                        Else
                            lstSelectedAccounts.Add(_ObjRecordset("Account Name").Value + "-->" + _ObjRecordset("Access Type").Value + "-->" + _ObjRecordset("Rights").Value)
                            _ObjRecordset.MoveNext()
                        End If
                    Loop
                    ' The recordset and connection are closed with the helper that matches the
                    ' backend that opened them; any backend other than Access uses the Ex
                    ' variants.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(_ObjRecordset)
                    Else
                        CloseRecordsetEx(_ObjRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(_ObjConection)
                Else
                    CloseDBConnectionEx(_ObjConection)
                End If
            End If
        Catch ex As Exception
            ' The error is logged with the legacy Err values and not rethrown, so the caller
            ' receives whatever rows were added before the failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAccountsForCopy")
        End Try
        Return lstSelectedAccounts
    End Function

    ''' <summary>
    ''' Appends the non-null Folder Path of each tblCopySourceFoldersList row for the task to
    ''' lstItems. The list is not cleared first, so calling twice with the same list duplicates
    ''' entries. Any backend other than Access is treated as SQL Server and connects through
    ''' SingleSQLDbName for Permission Manager.
    ''' </summary>
    Public Sub GetSavedSourceFolderListforCopy(ByVal strTaskName As String, ByRef lstItems As List(Of String))

        Dim _ObjConection As Object = Nothing
        Dim _ObjRecordset As Object = Nothing
        Dim _IsDbConnected As Boolean = False
        Dim _IsRecordsetOpened As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _ObjConection = CreateObject("ADODB.Connection")
                _IsDbConnected = OpenConnection(_ObjConection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                _IsDbConnected = OpenDBConnectionEx(_ObjConection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If _IsDbConnected = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    _ObjRecordset = CreateObject("ADODB.Recordset")
                    _IsRecordsetOpened = OpenRecordSet(_ObjRecordset, "Select * from [tblCopySourceFoldersList] where [TaskName]=" & Quotes(strTaskName), _ObjConection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The SQL Server table name takes the prefix resolved for POWER_SEARCH, while
                    ' the database is the Permission Manager one.
                    _IsRecordsetOpened = OpenRecordsetEx(_ObjConection, _ObjRecordset, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblCopySourceFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If _IsRecordsetOpened = True Then
                    ' Rows are read only when the legacy Err object holds no error; otherwise the
                    ' recordset is closed and lstItems is left unchanged.
                    If Err.Number = 0 Then
                        Do Until _ObjRecordset.Eof
                            ' Null paths are skipped, so fewer entries can be added than rows
                            ' read.
                            If Not IsDBNull(_ObjRecordset("Folder Path").value) Then
                                lstItems.Add(_ObjRecordset("Folder Path").value.ToString)
                            End If
                            _ObjRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(_ObjRecordset)
                    Else
                        CloseRecordsetEx(_ObjRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(_ObjConection)
                Else
                    CloseDBConnectionEx(_ObjConection)
                End If
            End If
        Catch ex As Exception
            ' The error is logged and swallowed; lstItems keeps any entries added before the
            ' failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSourceFolderListforCopy")
        End Try
    End Sub

    ''' <summary>
    ''' Sets SourceName to the entry of lstItems at the zero-based position stored in ShareIndex for
    ''' the task. lstItems is passed ByVal and only read here.
    ''' </summary>
    Public Sub GetSavedSourceFolderNameforCopy(ByVal strTaskName As String, ByVal lstItems As List(Of String), ByRef SourceName As String)

        Dim _ObjConection As Object = Nothing
        Dim _ObjRecordset As Object = Nothing
        Dim _IsDbConnected As Boolean = False
        Dim _IsRecordsetOpened As Boolean = False
        ' Stays 0 when no row exists or every ShareIndex is null, so the first entry of lstItems
        ' is picked in that case.
        Dim _intIndex As Integer = 0
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _ObjConection = CreateObject("ADODB.Connection")
                _IsDbConnected = OpenConnection(_ObjConection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                _IsDbConnected = OpenDBConnectionEx(_ObjConection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If _IsDbConnected = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    _ObjRecordset = CreateObject("ADODB.Recordset")
                    _IsRecordsetOpened = OpenRecordSet(_ObjRecordset, "Select * from [tblCopyShareIndex] where [TaskName]=" & Quotes(strTaskName), _ObjConection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    _IsRecordsetOpened = OpenRecordsetEx(_ObjConection, _ObjRecordset, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblCopyShareIndex] where [TaskName]=" & Quotes(strTaskName))
                End If
                If _IsRecordsetOpened = True Then
                    If Err.Number = 0 Then
                        ' Each non-null ShareIndex overwrites the one before, so the last such row
                        ' read decides. Rows holding 2 and then 1 give index 1, the second entry.
                        Do Until _ObjRecordset.Eof
                            If Not IsDBNull(_ObjRecordset("ShareIndex").value) Then
                                _intIndex = CInt(_ObjRecordset("ShareIndex").value)
                            End If
                            _ObjRecordset.Movenext()
                        Loop
                    End If
                    ' An empty lstItems or an index past its end throws here; the catch logs it
                    ' and SourceName keeps the value the caller passed in.
                    SourceName = lstItems(_intIndex).ToString
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(_ObjRecordset)
                    Else
                        CloseRecordsetEx(_ObjRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(_ObjConection)
                Else
                    CloseDBConnectionEx(_ObjConection)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSourceFolderNameforCopy")
        End Try
    End Sub

    ''' <summary>
    ''' Works like the source-folder reader but reads tblCopyTargetFoldersList. It appends each
    ''' non-null Folder Path to lstItems without clearing the list first.
    ''' </summary>
    Public Sub GetSavedTargetFolderListforCopy(ByVal strTaskName As String, ByRef lstItems As List(Of String))

        Dim _ObjConection As Object = Nothing
        Dim _ObjRecordset As Object = Nothing
        Dim _IsDbConnected As Boolean = False
        Dim _IsRecordsetOpened As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _ObjConection = CreateObject("ADODB.Connection")
                _IsDbConnected = OpenConnection(_ObjConection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                _IsDbConnected = OpenDBConnectionEx(_ObjConection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If _IsDbConnected = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    _ObjRecordset = CreateObject("ADODB.Recordset")
                    _IsRecordsetOpened = OpenRecordSet(_ObjRecordset, "Select * from [tblCopyTargetFoldersList] where [TaskName]=" & Quotes(strTaskName), _ObjConection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' Uses the same POWER_SEARCH prefix inside the Permission Manager SQL database
                    ' as the source-folder reader.
                    _IsRecordsetOpened = OpenRecordsetEx(_ObjConection, _ObjRecordset, "Select * from [" & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblCopyTargetFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If _IsRecordsetOpened = True Then
                    If Err.Number = 0 Then
                        Do Until _ObjRecordset.Eof
                            If Not IsDBNull(_ObjRecordset("Folder Path").value) Then
                                lstItems.Add(_ObjRecordset("Folder Path").value.ToString)
                            End If
                            _ObjRecordset.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(_ObjRecordset)
                    Else
                        CloseRecordsetEx(_ObjRecordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(_ObjConection)
                Else
                    CloseDBConnectionEx(_ObjConection)
                End If
            End If
        Catch ex As Exception
            ' The error is logged and swallowed, and lstItems keeps whatever target paths were
            ' added before the failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedTargetFolderListforCopy")
        End Try
    End Sub

#End Region

End Module
End Namespace
