' Reads the saved settings of a scheduled manager task from the manager information database and
' hands them back to the caller through ByRef arguments. Every routine follows the same path. It
' picks the backend from ADConnectionManager.BackEndDatabase, opens a connection, and selects the
' rows whose TaskName matches the tree node's Name. It walks those rows once, then closes the
' recordset and the connection with helpers from the same backend family. Access tables are named
' tbl..., and the other backend reads the matching Schedule-prefixed tables. Failures are caught
' and logged, not raised, so callers keep only what was added before the failure.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Appends the Account Name of each row stored for the node's task in the grant account list
    ''' table, in recordset order and without removing duplicates. Items already in lstAccounts are
    ''' kept. The list must already exist, because Add on Nothing raises an exception that is only
    ''' logged.
    ''' </summary>
    Public Sub GetManagerGrantAccountListSchedule(ByVal Node As TreeNode, ByRef lstAccounts As List(Of String))
        ' Both handles are typed Object so that the same variables can hold the late-bound ADODB
        ' objects on the Access path or whatever the Ex helpers work with on the other path.
        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Try
            ' The backend setting is read again before each open and close step, so the open and
            ' close helpers match as long as the setting does not change during the call.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Only the Access path needs an ADODB.Connection instance before opening. On the
                ' other path cnManagerInfo is still Nothing when it reaches OpenDBConnectionEx.
                cnManagerInfo = CreateObject("ADODB.Connection")
                ' DbName and SingleSQLDbName resolve the same MANAGER_INFO_DB key, each for its
                ' own backend.
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            ' If the connection does not open, nothing is queried or closed and the caller's list
            ' is left as it was.
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    ' Node.Name, passed through Quotes, is joined into the SQL text as the
                    ' TaskName to match. The forward-only cursor allows one pass, which is all the
                    ' loop makes.
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblManagerAccountsList] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblManagerAccountsList] where [TaskName]=" & Quotes(Node.Name))
                End If

                ' Only a recordset that opened is closed here. The connection is closed below in
                ' either case.
                If bManagerInfoExists = True Then
                    If Err.Number = 0 Then
                        ' Eof is tested before each read, so an empty result adds nothing. For
                        ' example, two rows holding 'A' add 'A' to the list twice.
                        While Not rsManagerInfo.Eof
                            If Not IsDBNull(rsManagerInfo("Account Name").value.ToString) Then
                                lstAccounts.Add(rsManagerInfo("Account Name").value.ToString)
                            End If
                            rsManagerInfo.Movenext()
                        End While
                    End If
                    ' The recordset is closed with the helper that matches the one used to open
                    ' it: CloseRecordset for Access, CloseRecordsetEx otherwise.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)

                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the exception's details into the log. Nothing
            ' is rethrown, so a caller cannot tell a failure from a task with no rows.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantAccountsListSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the grant account routine but reads the revoke account list
    ''' tables. Entries again come back in row order with duplicates kept, appended after anything
    ''' already in lstAccounts.
    ''' </summary>
    Public Sub GetManagerRevokeAccountListSchedule(ByVal Node As TreeNode, ByRef lstAccounts As List(Of String))
        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnManagerInfo = CreateObject("ADODB.Connection")
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    ' The Access path reads tblRevokeManagerAccountsList. The other backend reads
                    ' its Schedule-prefixed counterpart. Both use the Account Name column.
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblRevokeManagerAccountsList] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblRevokeManagerAccountsList] where [TaskName]=" & Quotes(Node.Name))
                End If

                If bManagerInfoExists = True Then
                    If Err.Number = 0 Then
                        While Not rsManagerInfo.Eof
                            If Not IsDBNull(rsManagerInfo("Account Name").value.ToString) Then
                                lstAccounts.Add(rsManagerInfo("Account Name").value.ToString)
                            End If
                            rsManagerInfo.Movenext()
                        End While
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)

                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            ' Failures are logged under this routine's own label and the list keeps whatever had
            ' been added so far.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerRevokeAccountsListSchedule")
        End Try
    End Sub
    ''' <summary>
    ''' Collects the distinct Permissions values stored for the node's task in the grant permission
    ''' tables into lstSelectedAllowPerm. A value already in the list is skipped, whether the caller
    ''' put it there or an earlier row did. For example, rows 'Read', 'Write', 'Read' with an empty
    ''' list leave 'Read', 'Write'.
    ''' </summary>
    Public Sub GetManagerGrantPermissionsSchedule(ByVal Node As TreeNode, ByRef lstSelectedAllowPerm As List(Of String))

        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Dim strPermissions As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnManagerInfo = CreateObject("ADODB.Connection")
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblManagerPermissions] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblManagerPermissions] where  [TaskName]=" & Quotes(Node.Name))
                End If

                ' Unlike the account routines, this loop runs without first checking Err.Number.
                If bManagerInfoExists = True Then
                    While Not rsManagerInfo.Eof
                        If Not IsDBNull(rsManagerInfo("Permissions").value.ToString) Then
                            strPermissions = rsManagerInfo("Permissions").value.ToString
                            ' List.Contains compares strings with default, case-sensitive
                            ' equality, so 'Read' and 'read' would both be kept.
                            If Not lstSelectedAllowPerm.Contains(rsManagerInfo("Permissions").value.ToString) Then
                                lstSelectedAllowPerm.Add(rsManagerInfo("Permissions").value.ToString)
                            End If
                        End If
                        rsManagerInfo.Movenext()
                    End While
                    ' The recordset is closed only after every row has been read, and the
                    ' connection is closed after that.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)
                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantPermissionsSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the distinct SID strings stored for the node's task in the revoke orphaned SID
    ''' tables into lstOrphanedSIDs. It uses the same de-duplicating loop as the permission
    ''' routines.
    ''' </summary>
    Public Sub GetManagerRevokeOrphanedSIDs(ByVal Node As TreeNode, ByRef lstOrphanedSIDs As List(Of String))

        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Dim strSID As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnManagerInfo = CreateObject("ADODB.Connection")
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblRevokeManagerOrphanedSIDs] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' On the non-Access backend the rows come from
                    ' ScheduletblRevokeManagerOrphanedSIDs. The SID column name is the same on
                    ' both backends.
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblRevokeManagerOrphanedSIDs] where  [TaskName]=" & Quotes(Node.Name))
                End If

                If bManagerInfoExists = True Then
                    While Not rsManagerInfo.Eof
                        If Not IsDBNull(rsManagerInfo("SID").value.ToString) Then
                            strSID = rsManagerInfo("SID").value.ToString
                            ' A SID is added once, even if it appears in several rows or the
                            ' caller already supplied it. Earlier entries keep their positions.
                            If Not lstOrphanedSIDs.Contains(rsManagerInfo("SID").value.ToString) Then
                                lstOrphanedSIDs.Add(rsManagerInfo("SID").value.ToString)
                            End If
                        End If
                        rsManagerInfo.Movenext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)
                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            ' After a failure the list holds the SIDs read before it, and the error shows only in
            ' the log.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerRevokeOrphanedSIDs")
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same de-duplicating read as the grant permission routine, but from the revoke
    ''' permission tables. A caller that passes one list to both routines gets a single merged set
    ''' without repeats.
    ''' </summary>
    Public Sub GetManagerRevokePermissionsSchedule(ByVal Node As TreeNode, ByRef lstSelectedAllowPerm As List(Of String))

        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Dim strPermissions As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnManagerInfo = CreateObject("ADODB.Connection")
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblRevokeManagerPermissions] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The non-Access path reads ScheduletblRevokeManagerPermissions. Both backends
                    ' are filtered by TaskName from the node.
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblRevokeManagerPermissions] where  [TaskName]=" & Quotes(Node.Name))
                End If

                If bManagerInfoExists = True Then
                    While Not rsManagerInfo.Eof
                        If Not IsDBNull(rsManagerInfo("Permissions").value.ToString) Then
                            strPermissions = rsManagerInfo("Permissions").value.ToString
                            ' The check also covers values placed in the list before this call, so
                            ' an earlier grant read can keep a revoke value from being added
                            ' twice.
                            If Not lstSelectedAllowPerm.Contains(rsManagerInfo("Permissions").value.ToString) Then
                                lstSelectedAllowPerm.Add(rsManagerInfo("Permissions").value.ToString)
                            End If
                        End If
                        rsManagerInfo.Movenext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)
                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerRevokePermissionsSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Returns one ACE type name through lstItem, not a list. Each row overwrites lstItem, so the
    ''' Name of the last row read wins. For example, rows 'Allow' then 'Deny' leave lstItem as
    ''' 'Deny'. With no rows, or if the open fails, lstItem keeps the value the caller passed in.
    ''' </summary>
    Public Sub GetManagerGrantAceListSchedule(ByVal Node As TreeNode, ByRef lstItem As String)
        Dim cnManagerInfo As Object = Nothing, rsManagerInfo As Object = Nothing
        Dim bRet As Boolean = False
        Dim bManagerInfoExists As Boolean = False
        Dim strItem As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnManagerInfo = CreateObject("ADODB.Connection")
                bRet = OpenConnection(cnManagerInfo, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                bRet = OpenDBConnectionEx(cnManagerInfo, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If
            If bRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsManagerInfo = CreateObject("ADODB.Recordset")
                    bManagerInfoExists = OpenRecordSet(rsManagerInfo, "Select * from [tblManagerAceTypes] where [TaskName]=" & Quotes(Node.Name), cnManagerInfo, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The query has no ORDER BY, so when a task has several rows the database
                    ' decides which one is read last and ends up in lstItem.
                    bManagerInfoExists = mGlob.OpenRecordsetEx(cnManagerInfo, rsManagerInfo, "Select * from [ScheduletblManagerAceTypes] where [TaskName]=" & Quotes(Node.Name))
                End If
                If bManagerInfoExists = True Then
                    If Err.Number = 0 Then
                        While Not rsManagerInfo.Eof
                            ' The Name value is turned into text before the check below, and
                            ' strItem holds that text for the assignment.
                            strItem = rsManagerInfo("Name").value.ToString
                            If Not IsDBNull(strItem) Then
                                lstItem = strItem
                            End If
                            rsManagerInfo.Movenext()
                        End While
                    End If
                    ' The recordset is closed after the last row has set lstItem.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsManagerInfo)
                    Else
                        CloseRecordsetEx(rsManagerInfo)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(cnManagerInfo)
                Else
                    CloseDBConnectionEx(cnManagerInfo)
                End If
            End If
        Catch ex As Exception
            ' On failure lstItem holds whatever the last completed row assigned, or the caller's
            ' original value if no row was read.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantAceListSchedule")
        End Try
    End Sub

End Module
End Namespace
