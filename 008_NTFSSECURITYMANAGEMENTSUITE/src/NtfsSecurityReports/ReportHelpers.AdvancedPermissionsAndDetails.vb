' Four helpers read a saved report task's settings back out of the power search database. One pair
' goes through the manager's data handler and the other through the standard data handler. Each
' one checks the backend: for MS Access it uses ADODB COM objects with
' OpenConnection/OpenRecordSet; otherwise it uses OpenDBConnectionEx/OpenRecordsetEx and a table
' name built from GetSQLTablesName and GetTableResName. Each queries one table by TaskName, copies
' the results into ByRef parameters, then closes the recordset and the connection with the
' routines that match the backend. Exceptions are logged through mGlob.WriteToLog and not
' rethrown, so callers get no success flag and must judge the result from the ByRef values.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    '<summary>
    'Read AdvancedPermissions from the [tblSelectedAdvancedPermissions] table
    '</summary>
    Public Sub GetManagerSelectedAdvancedPermissions(ByVal strTaskName As String, ByRef DctSelectedAllowPerm As List(Of String))
        ' These are declared as late-bound Object so the same variables can hold the ADODB objects
        ' made by CreateObject or whatever the SQL helpers hand back through ByRef.
        Dim CnPSearch As Object = Nothing
        Dim RscnPSearch As Object = Nothing
        Dim flag As Boolean = False
        Dim flagR As Boolean = False
        Dim strType As String
        Try
            ' The same backend test is repeated before each open and close, so every close routine
            ' pairs with the open routine that created the object.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnPSearch = CreateObject("ADODB.Connection")
                ' When flag is False nothing is queried and the caller's list comes back
                ' unchanged.
                flag = OpenConnection(CnPSearch, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else
                flag = OpenDBConnectionEx(CnPSearch, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If
            If flag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RscnPSearch = CreateObject("ADODB.Recordset")
                    ' The task name is spliced into the SQL text through Quotes; a forward-only
                    ' cursor suffices because the rows are read once, in order.
                    flagR = OpenRecordSet(RscnPSearch, "Select * from [tblSelectedAdvancedPermissions] where " & _
                    "[TaskName]=" & Quotes(strTaskName), CnPSearch, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' On the SQL path the table name is one bracketed identifier, made of
                    ' GetSQLTablesName(), then GetTableResName(...), then
                    ' "tblSelectedAdvancedPermissions".
                    flagR = mGlob.OpenRecordsetEx(CnPSearch, RscnPSearch, "Select * from [" & ADConnectionManager.GetSQLTablesName() & Gobj_Manager_DataHandler.GetTableResName("Manager Power Search") & _
                    "tblSelectedAdvancedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If flagR = True Then
                    ' The list is never cleared, so rows are appended to whatever the caller
                    ' passed in, and Contains drops duplicate Names. Example: rows "Read",
                    ' "Write", "Read" added to a list already holding "Write" give "Write",
                    ' "Read".
                    While Not RscnPSearch.Eof
                        If Not IsDBNull(RscnPSearch("Type").value.ToString) Then
                            strType = RscnPSearch("Type").value.ToString
                            If Not DctSelectedAllowPerm.Contains(RscnPSearch("Name").value.ToString) Then
                                DctSelectedAllowPerm.Add(RscnPSearch("Name").value.ToString)
                            End If
                        End If
                        ' Without MoveNext, Eof never becomes True and the loop never ends.
                        RscnPSearch.Movenext()
                    End While
                    ' The recordset is closed only when it opened, and always before the
                    ' connection it belongs to.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(RscnPSearch, True)
                    Else
                        CloseRecordsetEx(RscnPSearch)
                    End If
                End If
                ' The connection is closed whenever it opened, even if the recordset query failed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(CnPSearch)
                Else
                    CloseDBConnectionEx(CnPSearch)
                End If
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the caught exception's details into the log;
            ' the method then returns normally.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSelectedAdvancedPermissions")
        End Try
    End Sub


    '<summary>
    'Read AdvancedPermissions from the [tblSelectedAdvancedPermissions] table
    '</summary>
    Public Sub GetSelectedAdvancedPermissions(ByVal strTaskName As String, ByRef DctSelectedAllowPerm As List(Of String))
        Dim CnPSearch As Object = Nothing
        Dim RscnPSearch As Object = Nothing
        Dim flag As Boolean = False
        Dim flagR As Boolean = False
        Dim strType As String
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnPSearch = CreateObject("ADODB.Connection")
                ' Same flow as GetManagerSelectedAdvancedPermissions, but the database name and
                ' table prefix come from Gobj_DataHandler instead of Gobj_Manager_DataHandler.
                flag = OpenConnection(CnPSearch, Gobj_DataHandler.DbName("Power Search"))
            Else
                flag = OpenDBConnectionEx(CnPSearch, Gobj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If flag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RscnPSearch = CreateObject("ADODB.Recordset")
                    flagR = OpenRecordSet(RscnPSearch, "Select * from [tblSelectedAdvancedPermissions] where " & _
                    "[TaskName]=" & Quotes(strTaskName), CnPSearch, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    flagR = mGlob.OpenRecordsetEx(CnPSearch, RscnPSearch, "Select * from [" & ADConnectionManager.GetSQLTablesName() & Gobj_DataHandler.GetTableResName("Power Search") & _
                    "tblSelectedAdvancedPermissions] where  [TaskName]=" & Quotes(strTaskName))
                End If
                If flagR = True Then
                    ' Distinct Names are appended in first-seen order; existing entries stay in
                    ' the caller's list.
                    While Not RscnPSearch.Eof
                        If Not IsDBNull(RscnPSearch("Type").value.ToString) Then
                            strType = RscnPSearch("Type").value.ToString
                            If Not DctSelectedAllowPerm.Contains(RscnPSearch("Name").value.ToString) Then
                                DctSelectedAllowPerm.Add(RscnPSearch("Name").value.ToString)
                            End If
                        End If
                        RscnPSearch.Movenext()
                    End While
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(RscnPSearch, True)
                    Else
                        CloseRecordsetEx(RscnPSearch)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(CnPSearch)
                Else
                    ' The connection is closed only on the success path; an exception skips
                    ' straight to the Catch.
                    CloseDBConnectionEx(CnPSearch)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAdvancedPermissions")
        End Try
    End Sub


    '<summary>
    'Read report details from the [tblSearchReports] table
    '</summary>
    Public Sub GetManagerReportDetails(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef iInheritanceMode As Integer, ByRef UserProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True, Optional ByRef ReportType As String = "DACL", Optional ByRef IsBasic As String = Nothing)
        Dim CnPSearch As Object = Nothing
        Dim RscnPSearch As Object = Nothing
        Dim flag As Boolean = False
        Dim flagR As Boolean = False
        ' In this method the "Type" column goes to strType and only feeds blnIsAllUsers; it is not
        ' returned directly.
        Dim strType As String = String.Empty
        Dim strGlobalGroup, strLocalGroup As String
        Dim strUser As String = String.Empty
        strLocalGroup = String.Empty
        strGlobalGroup = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnPSearch = CreateObject("ADODB.Connection")
                flag = OpenConnection(CnPSearch, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                ' MANAGER_POWER_SEARCH selects the manager's power search database.
                flag = OpenDBConnectionEx(CnPSearch, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If
            If flag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RscnPSearch = CreateObject("ADODB.Recordset")
                    ' Fields are read from the current row only, so if several rows share a
                    ' TaskName, only the first one the cursor returns is used.
                    flagR = OpenRecordSet(RscnPSearch, "Select * from [tblSearchReports] where [TaskName]=" & Quotes(ReportName), CnPSearch, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    flagR = mGlob.OpenRecordsetEx(CnPSearch, RscnPSearch, "Select * from [" & ADConnectionManager.GetSQLTablesName() & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & _
                    "tblSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If
                If flagR = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' A DBNull column becomes an empty string through ToString, so text
                        ' outputs are never Nothing after a read.
                        Description = RscnPSearch("Description").value.ToString
                        strType = RscnPSearch("Type").value.ToString
                        UserProfileName = RscnPSearch("UserProfile").value.ToString
                        ' CInt needs numeric text, e.g. "2" gives 2. Empty or non-numeric text
                        ' throws, and the Catch logs it. Outputs assigned before this line keep
                        ' their new values, while those after it keep the caller's values.
                        iInheritanceMode = CInt(RscnPSearch("Inheritance Mode").value.ToString)
                        strUser = RscnPSearch("User").value.ToString
                        strLocalGroup = RscnPSearch("LocalGroup").value.ToString
                        strGlobalGroup = RscnPSearch("GlobalGroup").value.ToString
                        ' Each flag is True only when its column text equals "Y". For example,
                        ' Type "Y", User "Y", LocalGroup "N" and GlobalGroup empty give True,
                        ' True, False, False.
                        blnIsAllUsers = CBool(IIf(strType = "Y", True, False))
                        User = CBool(IIf(strUser = "Y", True, False))
                        LocalGroup = CBool(IIf(strLocalGroup = "Y", True, False))
                        GlobalGroup = CBool(IIf(strGlobalGroup = "Y", True, False))
                        ' ReportType is overwritten on every successful read, so the "DACL"
                        ' default survives only when no row is read; an empty column yields "".
                        ReportType = RscnPSearch("ReportType").value.ToString
                        IsBasic = RscnPSearch("IsBasic").value.ToString
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(RscnPSearch, True)
                    Else
                        CloseRecordsetEx(RscnPSearch)
                    End If
                End If
                ' Closing runs whether or not the recordset opened, as long as the connection did.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(CnPSearch)
                Else
                    CloseDBConnectionEx(CnPSearch)
                End If
            End If
        Catch ex As Exception
            ' Logged under the method's own name so entries can be told apart from
            ' GetReportDetails.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerReportDetails")
        End Try
    End Sub


    '<summary>
    'Read report details from the [tblSearchReports] table
    '</summary>
    Public Sub GetReportDetails(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef iInheritanceMode As Integer, ByRef UserProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True, Optional ByRef ReportType As String = "DACL", Optional ByRef IsBasic As String = Nothing, Optional ByRef ReportDescription As String = Nothing)
        Dim CnPSearch As Object = Nothing
        Dim RscnPSearch As Object = Nothing
        Dim flag As Boolean = False
        Dim flagR As Boolean = False
        Dim strGlobalGroup, strLocalGroup As String
        Dim strUser As String = String.Empty
        strLocalGroup = String.Empty
        strGlobalGroup = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CnPSearch = CreateObject("ADODB.Connection")
                flag = OpenConnection(CnPSearch, Gobj_DataHandler.DbName(POWER_SEARCH))
            Else
                ' POWER_SEARCH selects the standard power search database through
                ' Gobj_DataHandler.
                flag = OpenDBConnectionEx(CnPSearch, Gobj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If
            If flag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RscnPSearch = CreateObject("ADODB.Recordset")
                    flagR = OpenRecordSet(RscnPSearch, "Select * from [tblSearchReports] where [TaskName]=" & Quotes(ReportName), CnPSearch, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    flagR = mGlob.OpenRecordsetEx(CnPSearch, RscnPSearch, "Select * from [" & ADConnectionManager.GetSQLTablesName() & Gobj_DataHandler.GetTableResName(POWER_SEARCH) & _
                    "tblSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If
                If flagR = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        Description = RscnPSearch("Description").value.ToString
                        ' Here the "Type" column is returned through ReportDescription, and that
                        ' same value then decides blnIsAllUsers, so callers see the raw Type text.
                        ReportDescription = RscnPSearch("Type").value.ToString
                        UserProfileName = RscnPSearch("UserProfile").value.ToString
                        ' Like the manager variant, non-numeric "Inheritance Mode" text throws
                        ' here, and later outputs keep the caller's values.
                        iInheritanceMode = CInt(RscnPSearch("Inheritance Mode").value.ToString)
                        strUser = RscnPSearch("User").value.ToString
                        strLocalGroup = RscnPSearch("LocalGroup").value.ToString
                        strGlobalGroup = RscnPSearch("GlobalGroup").value.ToString
                        ' blnIsAllUsers is True only when the Type text is "Y"; any other text,
                        ' including an empty column, gives False.
                        blnIsAllUsers = CBool(IIf(ReportDescription = "Y", True, False))
                        User = CBool(IIf(strUser = "Y", True, False))
                        LocalGroup = CBool(IIf(strLocalGroup = "Y", True, False))
                        GlobalGroup = CBool(IIf(strGlobalGroup = "Y", True, False))
                        ReportType = RscnPSearch("ReportType").value.ToString
                        ' IsBasic is returned as raw column text, not converted to Boolean.
                        IsBasic = RscnPSearch("IsBasic").value.ToString
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(RscnPSearch, True)
                    Else
                        CloseRecordsetEx(RscnPSearch)
                    End If
                End If
                ' The connection close mirrors the open chosen above, keyed on the same backend
                ' setting.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(CnPSearch)
                Else
                    CloseDBConnectionEx(CnPSearch)
                End If
            End If
        Catch ex As Exception
            ' As in the other helpers, the error is logged and swallowed, so callers receive
            ' whatever outputs were set before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetails")
        End Try
    End Sub
End Module
End Namespace
