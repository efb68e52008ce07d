' Reads and writes the single options row that a folder-permission report keeps in the
' tblFolderPermReportLevelOptions table. It uses an ADODB connection when the backend is Access
' and the Ex connection helpers for any other backend. The getter builds a SELECT filtered by
' report ID and/or task name, copies the first matching row into its ByRef arguments and turns "Y"
' text flags into Booleans. The saver deletes the rows for the report ID and appends one new row,
' turning Booleans back into text flags. Both methods send any runtime error to a log entry and
' then to a shared cleanup block that closes whatever recordset and connection are still set.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Loads the stored options for a report into the caller's ByRef variables. Only
    ''' blnHideIdenticalPermissions is reset up front, so if no row matches, or neither key is
    ''' given, every other output keeps the value the caller passed in. The MailBody and MailSubject
    ''' arguments come in a different order here than in the saver's parameter list.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, _
    ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As String, ByRef strValidateFolders As String, ByRef strSkip As String, _
    ByRef strValdSMTpServer As String, ByRef strValdMailBody As String, ByRef strValdMailSubject As String, ByRef strValdFromAddress As String, ByRef strValdToaddress As String, _
    ByRef CanHighLightErrors As String, ByRef SelectedErrors As String, ByRef SelectedPermissions As String, ByRef SelectedAccounts As String, ByRef CanIncludeErrors As String, ByRef ExcludeInheritance As Boolean, _
    ByRef FilterConditions As String, ByRef CustomFields As String, ByRef blnIncludeMember As Boolean, _
    ByRef blnUnknown As Boolean, ByRef blnDisabled As Boolean, ByRef blnExpired As Boolean, ByRef blnIncludefiles As Boolean, Optional ByVal strTaskName As String = "")

        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the connection and
        ' recordset still get closed.
        On Error GoTo L1
        Dim mDBConn As Object = Nothing
        Dim objRSTTable As Object = Nothing
        Dim blnOpen As Boolean
        Dim blnOpenRS As Boolean
        Dim strSql As String
        Dim mFilter As String
        Dim mTaskilter As String
        blnOpen = False
        blnOpenRS = False
        blnHideIdenticalPermissions = False
        ' Nothing is queried unless at least one key is given; with both keys empty the sub only
        ' clears blnHideIdenticalPermissions.
        If (Not ISEmpty(strReportID) Or Not ISEmpty(strTaskName)) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mDBConn = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(mDBConn, strDBFullPath)
                ' On Access the table name is built from the tables-name prefix alone, so the
                ' caller's resource name is dropped; it is ByVal, so the caller's variable is
                ' unchanged.
                strResName = ""
            Else
                blnOpen = OpenDBConnectionEx(mDBConn, strDBFullPath)
            End If
            If blnOpen Then
                mFilter = Nothing
                ' The table name is bracketed as prefix plus resource name plus base name, and any
                ' filter is appended after the trailing space.
                strSql = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] "
                If Not ISEmpty(strReportID) Then
                    mFilter = "WHERE [ReportID] = " & Quotes(strReportID)
                End If
                ' The task clause starts with WHERE or AND depending on whether a report filter
                ' was built. For example, report R1 with task T1 gives "WHERE [ReportID] =
                ' Quotes(R1) AND [TaskName] = Quotes(T1)", while task T1 alone gives "WHERE
                ' [TaskName] = Quotes(T1)".
                If Not ISEmpty(strTaskName) Then
                    If Not ISEmpty(mFilter) Then
                        mTaskilter = " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        mTaskilter = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                ' When a key is empty its filter variable stays Nothing, and concatenating Nothing
                ' adds no text, so the statement is well formed in all three key combinations.
                strSql = strSql & mFilter & mTaskilter
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRSTTable = CreateObject("ADODB.Recordset")
                    ' Forward-only, read-only access is enough because one row is read once.
                    blnOpenRS = OpenRecordSet(objRSTTable, strSql, mDBConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    blnOpenRS = mGlob.OpenRecordsetEx(mDBConn, objRSTTable, strSql)
                End If
                If blnOpenRS Then
                    ' Only the first matching row is read; any further rows that share the keys
                    ' are ignored.
                    If Not objRSTTable.EOF Then
                        ' A text flag counts as True only when it is exactly "Y"; any other stored
                        ' value, such as "N" or "F", gives False.
                        blnHideIdenticalPermissions = IIf(objRSTTable("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeMembership = IIf(objRSTTable("Include Membership").Value = "Y", True, False)
                        ' blnIncludeSid is declared As String, so the caller receives the Boolean
                        ' result converted to text rather than a "Y"/"N" value.
                        blnIncludeSid = IIf(objRSTTable("Include SID").Value = "Y", True, False)
                        ' These columns are passed through as text; ToString turns a database null
                        ' into an empty string.
                        strValidateFolders = objRSTTable("CanValidate").Value.ToString
                        strSkip = objRSTTable("SkipCollection").Value.ToString
                        strValdSMTpServer = objRSTTable("ValdSMTPServer").Value.ToString
                        strValdMailBody = objRSTTable("ValdMailBody").Value.ToString
                        strValdMailSubject = objRSTTable("ValdMailSubject").Value.ToString
                        strValdFromAddress = objRSTTable("ValdFromAddress").Value.ToString
                        strValdToaddress = objRSTTable("ValdToAddress").Value.ToString
                        CanHighLightErrors = objRSTTable("CanHighlight").Value.ToString
                        SelectedErrors = objRSTTable("ErrorDetails").Value.ToString
                        SelectedPermissions = objRSTTable("PermissionDetails").Value.ToString
                        SelectedAccounts = objRSTTable("AccountDetails").Value.ToString
                        CanIncludeErrors = objRSTTable("IncludeErrors").Value.ToString
                        ExcludeInheritance = IIf(objRSTTable("ExcludeInheritance").Value = "Y", True, False)
                        FilterConditions = objRSTTable("FilterConditions").Value.ToString
                        CustomFields = objRSTTable("CustomFields").Value.ToString
                        blnIncludeMember = IIf(objRSTTable("Include Member").Value = "Y", True, False)
                        ' These three columns are assigned without a "Y" test, so they must hold
                        ' values convertible to Boolean, which is how the saver writes them.
                        blnUnknown = objRSTTable("Unknown").Value
                        blnDisabled = objRSTTable("Disabled").Value
                        blnExpired = objRSTTable("Expired").Value
                        blnIncludefiles = IIf(objRSTTable("Include Files").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRSTTable, True)
                    Else
                        CloseRecordsetEx(objRSTTable)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mDBConn)
                Else
                    CloseDBConnectionEx(mDBConn)
                End If
            End If
        End If
' Reached both after normal completion and from the error handler; it closes anything still
' referenced, using the close routine that matches the backend.
L0:
        If Not objRSTTable Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRSTTable, True)
            Else
                CloseRecordsetEx(objRSTTable)
            End If
        End If
        If Not mDBConn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(mDBConn)
            Else
                CloseDBConnectionEx(mDBConn)
            End If
        End If
        Exit Sub
L1:
        ' Logs the error under the tag "mGlob" and this method's name, then resumes at cleanup.
        ' The caller gets no error, so the outputs may be only partly filled if a failure happens
        ' while the row is being read.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume L0
    End Sub
    ''' <summary>
    ''' Replaces the stored options for one report by deleting the rows with its report ID and
    ''' appending one new row; the TaskName column is not set here. blnHideIdenticalPermissions is
    ''' declared ByRef but is only read.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, _
        ByVal strResName As String, ByVal blnIncludeMemberShip As Boolean, ByVal blnIncludeSID As Boolean, ByVal strValidate As String, ByVal strSkipCollection As String, _
        ByVal ValdSMTpServer As String, ByVal ValdMailSubject As String, ByVal ValdMailBody As String, ByVal ValdFromAddress As String, ByVal ValdToaddress As String, _
        ByVal HighLightErrors As Boolean, ByVal ItemsSelected As String, ByVal PermissionsSelected As String, ByVal AccountcategorySelected As String, ByVal IncludeErrors As Boolean, _
        ByVal ExcludeInheritance As Boolean, ByVal strFilterConditions As String, ByVal CustomFields As String, ByVal blnIncludeMember As Boolean, _
        ByVal blnUnknown As Boolean, ByVal blnDisabled As Boolean, ByVal blnExpired As Boolean, ByVal blnIncludefiles As Boolean)

        On Error GoTo L1
        Dim mDBConn As Object = Nothing
        Dim objRSTTable As Object = Nothing
        Dim blnOpenRS As Boolean
        Dim mExcludeInheritance As String = String.Empty
        Dim HighLightErrsz As String = String.Empty
        Dim mIncludeMember As String = String.Empty
        Dim mIncludefiles As String = String.Empty
        Dim mHideIdentical As String = String.Empty
        Dim mIncludeSid As String = String.Empty
        Dim mIncludeMemberShip As String = String.Empty
        Dim blnOpen As Boolean
        blnOpen = False
        blnOpenRS = False
        HighLightErrsz = String.Empty
        mIncludeMember = String.Empty
        mIncludefiles = String.Empty
        ' The database path and the report ID must both be non-empty; otherwise nothing is deleted
        ' or written.
        If (Not ISEmpty(strDBFullPath) And Not ISEmpty(strReportID)) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The delete runs through its own helper before this method opens its connection.
                ' The Access call names the bare table, while the other branch adds the prefix and
                ' resource name, matching how each branch names the table in the SELECT below.
                DeleteTableRows("[tblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
                mDBConn = CreateObject("ADODB.Connection")
                blnOpen = OpenConnection(mDBConn, strDBFullPath)
            Else
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))
                blnOpen = OpenDBConnectionEx(mDBConn, strDBFullPath)
            End If
            If blnOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRSTTable = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 returns no rows, giving an empty updatable recordset that serves
                    ' only for AddNew; the optimistic lock type allows the insert.
                    blnOpenRS = OpenRecordSet(objRSTTable, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", mDBConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpenRS = mGlob.OpenRecordsetEx(mDBConn, objRSTTable, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] WHERE 1=2")
                End If
                If blnOpenRS Then
                    mHideIdentical = IIf(blnHideIdenticalPermissions, "Y", "N")
                    mIncludeMemberShip = IIf(blnIncludeMemberShip, "Y", "N")
                    mIncludeSid = IIf(blnIncludeSID, "Y", "N")
                    ' ExcludeInheritance and CanHighlight are written as "Y" or "F" rather than
                    ' "N". The reader tests only for "Y", so "F" still reads back as False.
                    mExcludeInheritance = IIf(ExcludeInheritance, "Y", "F")
                    HighLightErrsz = IIf(HighLightErrors, "Y", "F")
                    mIncludeMember = IIf(blnIncludeMember, "Y", "N")
                    mIncludefiles = IIf(blnIncludefiles, "Y", "N")
                    ' AddNew starts the row, the field assignments below fill it, and Update
                    ' writes it to the table.
                    objRSTTable.AddNew()
                    objRSTTable("ReportID").Value = strReportID
                    objRSTTable("Hide Identical Permissions").Value = mHideIdentical
                    objRSTTable("Include Membership").Value = mIncludeMemberShip
                    objRSTTable("Include SID").Value = mIncludeSid
                    objRSTTable("CanValidate").Value = strValidate
                    objRSTTable("SkipCollection").Value = strSkipCollection
                    objRSTTable("ValdSMTPServer") = ValdSMTpServer
                    objRSTTable("ValdMailBody") = ValdMailBody
                    objRSTTable("ValdMailSubject") = ValdMailSubject
                    objRSTTable("ValdFromAddress") = ValdFromAddress
                    objRSTTable("ValdToAddress") = ValdToaddress
                    objRSTTable("CanHighlight") = HighLightErrsz
                    objRSTTable("ErrorDetails") = ItemsSelected
                    objRSTTable("PermissionDetails") = PermissionsSelected
                    objRSTTable("AccountDetails") = AccountcategorySelected
                    ' IncludeErrors, Unknown, Disabled and Expired are stored as Booleans, not
                    ' text flags. The reader takes IncludeErrors back as text through ToString and
                    ' the other three as Booleans.
                    objRSTTable("IncludeErrors") = IncludeErrors
                    objRSTTable("ExcludeInheritance") = mExcludeInheritance
                    objRSTTable("FilterConditions") = strFilterConditions
                    objRSTTable("CustomFields") = CustomFields
                    objRSTTable("Include Member") = mIncludeMember
                    objRSTTable("Unknown") = blnUnknown
                    objRSTTable("Disabled") = blnDisabled
                    objRSTTable("Expired") = blnExpired
                    objRSTTable("Include Files") = mIncludefiles
                    objRSTTable.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRSTTable, True)
                    Else
                        CloseRecordsetEx(objRSTTable)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(mDBConn)
                Else
                    CloseDBConnectionEx(mDBConn)
                End If
            End If
        End If
' Shared cleanup, reached after normal completion and from the error handler; each close routine
' is chosen to match the backend.
L0:
        If Not objRSTTable Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRSTTable, True)
            Else
                CloseRecordsetEx(objRSTTable)
            End If
        End If
        If Not mDBConn Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(mDBConn)
            Else
                CloseDBConnectionEx(mDBConn)
            End If
        End If
        Exit Sub
L1:
        ' Logs the error and resumes at cleanup without raising it to the caller. A failure after
        ' the delete step can therefore leave the report with no options row.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptions")
        Resume L0
    End Sub

End Module
End Namespace
