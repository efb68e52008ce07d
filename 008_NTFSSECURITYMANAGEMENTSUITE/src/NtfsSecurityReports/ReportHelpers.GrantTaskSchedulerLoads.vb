' Each routine reads back one piece of a scheduled grant or replace-permission task's saved
' settings from the backend database and returns it through a ByRef argument. All six follow the
' same sequence. First they pick the connection path from ADConnectionManager.BackEndDatabase: for
' MSAccess they create the ADODB objects here, otherwise they use the Ex helpers. Next they open a
' forward-only recordset filtered on TaskName and walk every row. Finally they close the recordset
' and then the connection with the helper that matches the backend that opened them. Any exception
' is logged through WriteToLog, and three of the routines also call CloseReportObjects.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "Function for loading task schedular Arguments"
    ''' <summary>
    ''' Adds one grid row per account name stored for the task, with the name in column 0 and a
    ''' blue, underlined "Remove" text in column 2. Rows already in the grid are not cleared, so
    ''' calling this again only appends names for which ListItemPresentBR returns False.
    ''' </summary>
    Public Sub LoadAccountsListForGrantTaskSchedulerBR(ByRef objListView As System.Windows.Forms.DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim lngIndex As Integer
        Dim conDB As Object
        Dim rstTemp As Object
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False

        ' Records whether a recordset was opened; it is passed to CloseReportObjects in the Catch
        ' together with FuncRes.
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If

            ' A failed connection returns at once without a log entry, leaving the grid as it was.
            If FuncRes = False Then
                Exit Sub
            End If

            'Retrieve List of Accounts for the task
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                ' The task name is wrapped by Quotes and concatenated into the SQL text, and a
                ' forward-only cursor suffices because each row is read once, in order.
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerAccountsList] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                ' The non-Access table name is the GetSQLTablesName prefix, then strResName, then
                ' the base name: with prefix "x_" and strResName "R1" the query reads from
                ' [x_R1tblManagerAccountsList].
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerAccountsList] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof
                    ' An account is skipped when ListItemPresentBR reports it already present or
                    ' when it equals "Same as parent" in any letter case; because And does not
                    ' short-circuit, both tests run on every row.
                    If ListItemPresentBR(objListView, rstTemp("Account Name").Value) = False And Not String.Equals(rstTemp("Account Name").Value, "Same as parent", StringComparison.InvariantCultureIgnoreCase) Then
                        ' Rows.Add returns the new row's index, which is used to fill its cells;
                        ' column 1 is left empty here.
                        lngIndex = objListView.Rows.Add()
                        objListView.Rows(lngIndex).Cells(0).Value = rstTemp("Account Name").Value
                        objListView.Rows(lngIndex).Cells(2).Value = "Remove"
                        objListView.Rows(lngIndex).Cells(2).Style.ForeColor = Color.Blue
                        objListView.Rows(lngIndex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                    End If

                    rstTemp.MoveNext()
                Loop

                ' The recordset is released with the helper that matches the backend chosen when
                ' it was opened.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If

            'Close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the caught exception's details; the routine
            ' name logged here is "LoadAccountsListForGrantTaskScheduler".
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForGrantTaskScheduler")
            CloseReportObjects(conDB, rstTemp, FuncRes, blnOpenRecSet)
        End Try
    End Sub

    ''' <summary>
    ''' Appends each distinct, non-null Permissions value for the task to lstpermissions in row
    ''' order, and values already in the list before the call are not added again. For example, rows
    ''' "Read", null, "Read", "Modify" on an empty list give ["Read", "Modify"].
    ''' </summary>
    Public Sub LoadPermissionsforGrantTaskScheduler(ByRef lstpermissions As List(Of String), ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim strOutPath As String
        Dim conDB As Object
        Dim rstTemp As Object
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If
            If FuncRes = False Then
                Exit Sub
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerPermissions] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerPermissions] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof
                    ' Null permissions are skipped, so no empty entry reaches the list.
                    If Not IsDBNull(rstTemp("Permissions").value) Then
                        strOutPath = rstTemp("Permissions").value.ToString
                        ' List.Contains compares strings exactly and case-sensitively, so "Read"
                        ' and "read" would both be kept.
                        If Not lstpermissions.Contains(rstTemp("Permissions").value.ToString) Then
                            lstpermissions.Add(rstTemp("Permissions").Value)
                        End If
                    End If

                    rstTemp.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If
            'Close the Database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadPermissionsforGrantTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Sets AceType to the Name of the last row read, so rows "Allow" then "Deny" leave "Deny". If
    ''' the task has no rows, or the connection fails, AceType keeps whatever value the caller
    ''' passed in.
    ''' </summary>
    Public Sub LoadAceTypeListForGrantTaskScheduler(ByRef AceType As String, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim conDB As Object
        Dim rstTemp As Object
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If

            If FuncRes = False Then
                Exit Sub
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerAceTypes] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerAceTypes] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof
                    ' Each row overwrites the previous value, so only the final row's Name
                    ' survives the loop.
                    AceType = rstTemp("Name").Value
                    rstTemp.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If

            'Close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAceTypeListForGrantTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the apply-onto Name and Mode flag stored for a grant task. As with the ACE type, the
    ''' last row wins, and when there are no rows both ByRef values are left unchanged.
    ''' </summary>
    Public Sub LoadApplyOntoForGrantTaskScheduler(ByRef ApplyOnto As String, ByRef Applymode As Boolean, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim conDB As Object
        Dim rstTemp As Object
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If

            If FuncRes = False Then
                Exit Sub
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerApplyontoOption] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerApplyontoOption] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof

                    ApplyOnto = rstTemp("Name").Value
                    ' Only a Mode of "Y" yields True; any other value sets Applymode to False.
                    Applymode = IIf(rstTemp("Mode").Value = "Y", True, False)
                    rstTemp.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If

            'Close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadApplyOntoForGrantTaskScheduler")
            ' On an exception the error is logged first, and then CloseReportObjects receives the
            ' connection, the recordset and both flags recording how far opening got.
            CloseReportObjects(conDB, rstTemp, FuncRes, blnOpenRecSet)
        End Try
    End Sub

    ''' <summary>
    ''' Works like LoadApplyOntoForGrantTaskScheduler but reads tblManagerReplaceApplyontoOption,
    ''' the apply-onto setting stored for replace-permission tasks, and its Catch only logs.
    ''' </summary>
    Public Sub LoadApplyOntoForReplacePermTaskScheduler(ByRef ApplyOnto As String, ByRef Applymode As Boolean, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim conDB As Object
        Dim rstTemp As Object
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If

            If FuncRes = False Then
                Exit Sub
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerReplaceApplyontoOption] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerReplaceApplyontoOption] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof

                    ApplyOnto = rstTemp("Name").Value
                    ' The same "Y" test as in the grant version decides Applymode, and later rows
                    ' overwrite earlier ones.
                    Applymode = IIf(rstTemp("Mode").Value = "Y", True, False)
                    rstTemp.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If

            'Close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadApplyOntoForReplacePermTaskScheduler")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one dictionary entry per row. The key is a new one-item list holding the Share Path,
    ''' and the value is a list of [User Name, Old Permissions]. Because List keys compare by
    ''' reference, two rows with the same Share Path become two separate entries. A lookup with a
    ''' freshly built list finds nothing, so entries can only be reached by enumeration.
    ''' </summary>
    Public Sub LoadSelectedEntriesForReplacePermTaskScheduler(ByRef lstOfEntries As Dictionary(Of List(Of String), List(Of String)), ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim FuncRes As Boolean
        Dim conDB As Object
        Dim rstTemp As Object
        Dim lst As List(Of String)
        Dim lstValues As List(Of String)
        conDB = Nothing
        rstTemp = Nothing
        FuncRes = False
        Dim blnOpenRecSet As Boolean = False
        Try
            'Open DB connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conDB = CreateObject("ADODB.Connection")
                FuncRes = OpenConnection(conDB, strDBName)
            Else
                FuncRes = OpenDBConnectionEx(conDB, strDBName)
            End If

            If FuncRes = False Then
                Exit Sub
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstTemp = CreateObject("ADODB.Recordset")
                blnOpenRecSet = OpenRecordSet(rstTemp, "Select * from [tblManagerReplaceSelectedEntries] where [TaskName]=" & Quotes(strTaskName), conDB, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                blnOpenRecSet = OpenRecordsetEx(conDB, rstTemp, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerReplaceSelectedEntries] where [TaskName]=" & Quotes(strTaskName))
            End If

            If blnOpenRecSet = True Then
                Do While Not rstTemp.Eof
                    ' New list instances are created for every row so that no two entries share a
                    ' key or value object.
                    lst = New List(Of String)
                    lstValues = New List(Of String)
                    lst.Add(rstTemp("Share Path").Value)
                    lstValues.Add(rstTemp("User Name").Value)
                    lstValues.Add(rstTemp("Old Permissions").Value)
                    ' Dictionary.Add throws on a duplicate key, but each key here is a new
                    ' instance, so rows never collide; entries already in lstOfEntries are kept.
                    lstOfEntries.Add(lst, lstValues)
                    rstTemp.MoveNext()
                Loop

                ' The recordset is closed before the connection, in the same order as the other
                ' loaders.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rstTemp, True)
                Else
                    CloseRecordsetEx(rstTemp)
                End If
            End If

            'Close the database connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conDB)
            Else
                CloseDBConnectionEx(conDB)
            End If
        Catch ex As Exception
            ' Logs under this routine's name, then releases whatever was opened through
            ' CloseReportObjects, as the grid and grant apply-onto loaders do.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSelectedEntriesForReplacePermTaskScheduler")
            CloseReportObjects(conDB, rstTemp, FuncRes, blnOpenRecSet)
        End Try
    End Sub
#End Region

End Module
End Namespace
