' Loads the saved settings of a named scheduled task from the back-end database: its apply-rule
' flags, the accounts to revoke and its orphaned SIDs. Each public routine picks the ADODB path or
' the other path from ADConnectionManager.BackEndDatabase, opens a connection, and runs a query
' filtered by TaskName. It reads the rows forward only, then closes the recordset and connection
' with the helper pair that matches the path used to open them. Results go back through ByRef
' arguments or the control or list passed in, and exceptions are logged through mGlob.WriteToLog
' instead of being raised.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Reads the tblManagerSelectedApplyRules rows for strTaskName and sets eight ByRef flags, each
    ''' True only when its column holds "Y". Some column names differ from the flags:
    ''' ResetAllExplicitAccount comes from ResetAllAccountMode and AddExistpermission from
    ''' ModifyExistAccountMode. Every row overwrites all eight flags, so when several rows match,
    ''' the last row read wins. If the open fails or no rows come back, the flags keep whatever the
    ''' caller passed in.
    ''' </summary>
    Public Sub LoadApplyRulesForGrantTaskScheduler(ByRef ResetAllExplicitAccount As Boolean, _
                                        ByRef RemoveExplicit As Boolean, _
                                        ByRef ResetExistAccount As Boolean, _
                                        ByRef AddExistpermission As Boolean, _
                                        ByRef IncludeDescendants As Boolean, _
                                        ByRef AllowInheritance As Boolean, _
                                        ByRef CopyInheritance As Boolean, _
                                        ByRef RemoveInheritance As Boolean, _
                                        ByVal strTaskName As String, _
                                        ByVal strReportID As String, _
                                         ByVal strDBName As String, _
                                         ByVal strResName As String)

        ' Both are declared from Nothing and so are typed Object, which lets them hold the
        ' late-bound ADODB COM objects on the Access path and whatever the Ex helpers work with on
        ' the other path.
        Dim objconn = Nothing
        Dim rs = Nothing

        Dim blnSucceeded As Boolean = False
        Dim blnRecFound As Boolean = False

        Try
            'open database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Only the Access path creates the COM connection object here, before
                ' OpenConnection opens it against strDBName.
                objconn = CreateObject("ADODB.Connection")
                blnSucceeded = OpenConnection(objconn, strDBName)
            Else
                blnSucceeded = OpenDBConnectionEx(objconn, strDBName)
            End If

            ' All querying and every close call sit inside this check, so a failed open leaves the
            ' ByRef flags untouched and closes nothing.
            If blnSucceeded = True Then
                'create the object Recordset in order to open it
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    blnRecFound = OpenRecordSet(rs, "Select * from [tblManagerSelectedApplyRules] where [TaskName]=" & Quotes(strTaskName), objconn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' The table name is built as "[" + GetSQLTablesName() + escaped strResName +
                    ' "tblManagerSelectedApplyRules]". For example, strResName "Res]1" becomes
                    ' "Res]]1", so the bracketed identifier does not end early.
                    blnRecFound = mGlob.OpenRecordsetEx(objconn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "" & EscapeBracketedName(strResName) & "tblManagerSelectedApplyRules] where [TaskName]=" & Quotes(strTaskName))
                End If

                If blnRecFound = True Then
                    Do While Not rs.Eof
                        ' Any value other than "Y" gives False. IIf returns an Object that is
                        ' converted to Boolean on assignment.
                        ResetAllExplicitAccount = IIf(rs("ResetAllAccountMode").Value = "Y", True, False)
                        RemoveExplicit = IIf(rs("RemoveExplicitAccount").Value = "Y", True, False)
                        ResetExistAccount = IIf(rs("ResetExistAccountMode").Value = "Y", True, False)
                        AddExistpermission = IIf(rs("ModifyExistAccountMode").Value = "Y", True, False)
                        AllowInheritance = IIf(rs("AllowInheritance").Value = "Y", True, False)
                        CopyInheritance = IIf(rs("CopyInheritance").Value = "Y", True, False)
                        RemoveInheritance = IIf(rs("RemoveInheritance").Value = "Y", True, False)
                        IncludeDescendants = IIf(rs("IncludeDescendants").Value = "Y", True, False)
                        rs.MoveNext()
                    Loop
                    ' The recordset is closed only when the open reported rows, and it uses the
                    ' close helper that pairs with the open helper chosen above.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                ' The connection is closed whether or not any rows were found.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objconn)
                Else
                    CloseDBConnectionEx(objconn)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so the log gets
            ' its code and message under this routine's name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadApplyRulesForGrantTaskScheduler")
        End Try
    End Sub


    ''' <summary>
    ''' Adds to objListView each account name stored for the task in tblRevokeManagerAccountsList.
    ''' Items already in the list are kept, and rows for which ListItemPresent returns True are not
    ''' added again.
    ''' </summary>
    Public Sub LoadAccountsListForRevokeTaskScheduler(ByRef objListView As ListView, _
                                                      ByVal strTaskName As String, _
                                                      ByVal strReportID As String, _
                                                      ByVal strDBName As String, _
                                                      ByVal strResName As String)

        Dim objconn = Nothing
        Dim rs = Nothing

        Dim blnSucceeded As Boolean = False
        Dim blnRecFound As Boolean = False

        Try
            'open database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objconn = CreateObject("ADODB.Connection")
                blnSucceeded = OpenConnection(objconn, strDBName)
            Else
                blnSucceeded = OpenDBConnectionEx(objconn, strDBName)
            End If
            If blnSucceeded = True Then
                'create the object Recordset in order to open it
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    blnRecFound = OpenRecordSet(rs, "Select * from [tblRevokeManagerAccountsList] where [TaskName]=" & Quotes(strTaskName), objconn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecFound = mGlob.OpenRecordsetEx(objconn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "" & EscapeBracketedName(strResName) & "tblRevokeManagerAccountsList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecFound = True Then
                    Do While Not rs.Eof
                        ' The "Same as parent" entry is skipped with an invariant,
                        ' case-insensitive match, so "SAME AS PARENT" is left out too. Because the
                        ' code uses And rather than AndAlso, both tests run for every row.
                        If Not ListItemPresent(objListView, rs.Item("Account Name").Value) And Not String.Equals(CStr(rs.Item("Account Name").Value), "Same as parent", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The account name serves as both the item key and its text, and the
                            ' image key is empty.
                            objListView.Items.Add(CStr(rs.Item("Account Name").Value), CStr(rs.Item("Account Name").Value), "")
                        End If
                        rs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objconn)
                Else
                    CloseDBConnectionEx(objconn)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForRevokeTaskScheduler")
        End Try
    End Sub
    ''' <summary>
    ''' Grid version of LoadAccountsListForRevokeTaskScheduler that uses the same query and the same
    ''' skip rules. For each new name it adds a row with the name in column 0 and a blue, underlined
    ''' "Remove" in column 2, so the grid needs at least three columns. Column 1 is not set, and the
    ''' error log records the non-grid routine's name.
    ''' </summary>
    Public Sub LoadAccountsListForRevokeTaskSchedulerBR(ByRef objListView As DataGridView, _
                                                      ByVal strTaskName As String, _
                                                      ByVal strReportID As String, _
                                                      ByVal strDBName As String, _
                                                      ByVal strResName As String)

        Dim objconn = Nothing
        Dim rs = Nothing

        Dim blnSucceeded As Boolean = False
        Dim blnRecFound As Boolean = False

        Try
            'open database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objconn = CreateObject("ADODB.Connection")
                blnSucceeded = OpenConnection(objconn, strDBName)
            Else
                blnSucceeded = OpenDBConnectionEx(objconn, strDBName)
            End If
            If blnSucceeded = True Then
                'create the object Recordset in order to open it
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    blnRecFound = OpenRecordSet(rs, "Select * from [tblRevokeManagerAccountsList] where [TaskName]=" & Quotes(strTaskName), objconn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecFound = mGlob.OpenRecordsetEx(objconn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "" & EscapeBracketedName(strResName) & "tblRevokeManagerAccountsList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecFound = True Then
                    Dim intindex As Integer
                    Do While Not rs.Eof
                        If Not ListItemPresentBR(objListView, rs.Item("Account Name").Value) And Not String.Equals(CStr(rs.Item("Account Name").Value), "Same as parent", StringComparison.InvariantCultureIgnoreCase) Then
                            ' Rows.Add() with no arguments appends an empty row and returns its
                            ' index, which the next lines use to fill its cells.
                            intindex = objListView.Rows.Add()
                            objListView.Rows(intindex).Cells(0).Value = rs.Item("Account Name").Value
                            objListView.Rows(intindex).Cells(2).Value = "Remove"
                            ' Blue underlined Arial 8 text makes the "Remove" cell look like a
                            ' link.
                            objListView.Rows(intindex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(intindex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                        End If
                        rs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objconn)
                Else
                    CloseDBConnectionEx(objconn)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForRevokeTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Appends to lstOrphanedSIDs the SID values stored for the task in
    ''' tblRevokeManagerOrphanedSIDs, as strings. Entries already in the list stay, and the list is
    ''' not cleared first.
    ''' </summary>
    Public Sub LoadOrphanedAccountsForRevokeTaskScheduler(ByRef lstOrphanedSIDs As List(Of String), _
                                                          ByVal strTaskName As String, _
                                                          ByVal strReportID As String, _
                                                          ByVal strDBName As String, _
                                                          ByVal strResName As String)

        Dim objconn = Nothing
        Dim rs = Nothing

        Dim blnSucceeded As Boolean = False
        Dim blnRecFound As Boolean = False
        Dim strSID As String

        Try
            'open database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objconn = CreateObject("ADODB.Connection")
                blnSucceeded = OpenConnection(objconn, strDBName)
            Else
                blnSucceeded = OpenDBConnectionEx(objconn, strDBName)
            End If
            If blnSucceeded = True Then
                'create the object Recordset in order to open it
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    blnRecFound = OpenRecordSet(rs, "Select * from [tblRevokeManagerOrphanedSIDs] where [TaskName]=" & Quotes(strTaskName), objconn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecFound = mGlob.OpenRecordsetEx(objconn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "" & EscapeBracketedName(strResName) & "tblRevokeManagerOrphanedSIDs] where [TaskName]=" & Quotes(strTaskName))
                End If
                If blnRecFound = True Then
                    Do While Not rs.Eof
                        ' DBNull.ToString gives an empty string, so without this check every null
                        ' SID would add a "" entry.
                        If Not IsDBNull(rs.Item("SID").value) Then
                            strSID = rs.Item("SID").value.ToString
                            ' List.Contains compares strings ordinally, so two SIDs that differ
                            ' only in letter case are both kept.
                            If Not lstOrphanedSIDs.Contains(rs.Item("SID").value.ToString) Then
                                lstOrphanedSIDs.Add(rs.Item("SID").value.ToString)
                            End If
                        End If
                        rs.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objconn)
                Else
                    CloseDBConnectionEx(objconn)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadOrphanedAccountsForRevokeTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Doubles every "]" so the name can sit inside a [ ... ] SQL identifier; for example "A]B"
    ''' becomes "A]]B". A Nothing name becomes an empty string, which leaves only the
    ''' GetSQLTablesName() prefix before the table name.
    ''' </summary>
    Private Function EscapeBracketedName(ByVal strName As String) As String
        If strName Is Nothing Then
            Return String.Empty
        End If
        Return strName.Replace("]", "]]")
    End Function
End Module
End Namespace
