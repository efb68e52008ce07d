' Reads the saved options of a scheduled manager task from the manager database, keyed by task
' name, and hands them back through ByRef parameters or a ListView. Every routine follows the same
' sequence: pick the Access or SQL back end from ADConnectionManager.BackEndDatabase, open a
' connection, open a recordset filtered on TaskName, walk it forward, then close the recordset
' before the connection using the close helper that matches the back end. Access tables are
' queried under their plain names, while the SQL back end uses the same names prefixed with
' Schedule, except the accounts list, whose SQL name is assembled at run time. Errors are logged
' through mGlob.WriteToLog rather than rethrown, so callers keep whatever values were filled
' before the failure.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Appends the distinct Name values stored for the task named by Node.Name to lstItem; the list
    ''' is not cleared first, so entries already present are kept and never duplicated.
    ''' </summary>
    Public Sub GetManagerRevokeAceListSchedule(ByVal Node As TreeNode, ByRef lstItem As List(Of String))
        Dim mcon As Object = Nothing
        Dim mrec As Object = Nothing
        Dim mflag As Boolean = False
        Dim mflagData As Boolean = False
        Dim resName As String
        Try

            ' The back end decides both how the connection object is created and which database
            ' name is used: DbName for Access, SingleSQLDbName for SQL.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                mcon = CreateObject("ADODB.Connection")
                mflag = OpenConnection(mcon, StartupModule.Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))

            Else

                mflag = OpenDBConnectionEx(mcon, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))

            End If

            ' When the connection cannot be opened nothing is read or closed, and lstItem is
            ' returned unchanged.
            If mflag = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mrec = CreateObject("ADODB.Recordset")
                    ' A forward-only cursor is enough because the rows are read once, front to
                    ' back.
                    mflagData = OpenRecordSet(mrec, "Select * from [tblRevokeManagerAceTypes] where [TaskName]=" & Quotes(Node.Name), mcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

                Else

                    mflagData = mGlob.OpenRecordsetEx(mcon, mrec, "Select * from [ScheduletblRevokeManagerAceTypes] where [TaskName]=" & Quotes(Node.Name))

                End If

                If mflagData = True Then

                    ' The loop runs only when the Err object holds no error number at this point.
                    If Err.Number = 0 Then

                        Do While Not mrec.Eof

                            resName = mrec("Name").value.ToString()

                            ' Null names are skipped, so only real values reach the list.
                            If IsDBNull(mrec("Name").value) = False Then

                                ' Example: rows Read, Write, Read added to an empty list leave it
                                ' holding Read and Write.
                                If Not lstItem.Contains(resName) Then
                                    lstItem.Add(resName)
                                End If

                            End If

                            mrec.Movenext()

                        Loop

                    End If

                    ' The recordset is closed before the connection it was opened on.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(mrec, True)

                    Else

                        CloseRecordsetEx(mrec)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(mcon)

                Else

                    CloseDBConnectionEx(mcon)

                End If

            End If

        Catch ex As Exception
            ' Logs the Err number and description together with the method name; the exception is
            ' not passed on to the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerRevokeAceListSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the apply-onto setting of the task through lstItems and mode; if no row matches,
    ''' both ByRef values keep what the caller passed in.
    ''' </summary>
    Public Sub GetManagerGrantApplyontooptionSchedule(ByVal Node As TreeNode, ByRef lstItems As String, ByRef mode As Boolean)
        Dim mcon As Object = Nothing
        Dim mrec As Object = Nothing
        Dim mflag As Boolean = False
        Dim mflagData As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                mcon = CreateObject("ADODB.Connection")
                mflag = OpenConnection(mcon, StartupModule.Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))

            Else

                mflag = OpenDBConnectionEx(mcon, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))

            End If

            If mflag = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mrec = CreateObject("ADODB.Recordset")
                    mflagData = OpenRecordSet(mrec, "Select * from [tblManagerApplyontoOption] where [TaskName]=" & Quotes(Node.Name), mcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

                Else

                    mflagData = mGlob.OpenRecordsetEx(mcon, mrec, "Select * from [ScheduletblManagerApplyontoOption] where [TaskName]=" & Quotes(Node.Name))
                End If

                If mflagData = True Then

                    If Err.Number = 0 Then

                        ' The inner handler logs a read failure but lets execution continue to the
                        ' close calls below, which the outer handler would skip.
                        Try
                        Do While Not mrec.Eof
                            ' Only an exact "Y" gives True; "N", any other text, or a lowercase
                            ' "y" gives False.
                            mode = IIf(mrec("Mode").Value = "Y", True, False)
                            ' Each row overwrites the previous one, so with rows named A then B,
                            ' lstItems ends as B.
                            lstItems = mrec("Name").value.ToString()
                            mrec.Movenext()

                        Loop
                        Catch exRead As Exception
                            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantApplyontoOptionSchedule")
                        End Try

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(mrec, True)

                    Else

                        CloseRecordsetEx(mrec)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(mcon)

                Else

                    CloseDBConnectionEx(mcon)

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantApplyontoOptionSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the eight apply-rule switches saved for the task, each stored as a "Y" flag in its own
    ''' column and returned through the matching ByRef argument.
    ''' </summary>
    Public Sub GetManagerGrantApplyRulesSchedule(ByVal Node As TreeNode, ByRef ResetAllExplicitAccount As Boolean, ByRef RemoveExplicit As Boolean, ByRef ResetExistAccount As Boolean, ByRef ModifyExistAccount As Boolean, ByRef AllowInheritance As Boolean, ByRef Copyinheritance As Boolean, ByRef RemoveInheritance As Boolean, ByRef IncludeDescendants As Boolean)
        Dim mcon As Object = Nothing
        Dim mrec As Object = Nothing
        Dim mflag As Boolean = False
        Dim mflagData As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                mcon = CreateObject("ADODB.Connection")
                mflag = OpenConnection(mcon, StartupModule.Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))

            Else

                mflag = OpenDBConnectionEx(mcon, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))

            End If

            If mflag = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mrec = CreateObject("ADODB.Recordset")
                    mflagData = OpenRecordSet(mrec, "Select * from [tblManagerSelectedApplyRules] where [TaskName]=" & Quotes(Node.Name), mcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else

                    mflagData = mGlob.OpenRecordsetEx(mcon, mrec, "Select * from [ScheduletblManagerSelectedApplyRules] where [TaskName]=" & Quotes(Node.Name))
                End If

                If mflagData = True Then

                    If Err.Number = 0 Then

                        Try
                        ' Every row overwrites all eight flags, so the last matching row decides
                        ' them; with no rows the caller's values are left as they were.
                        Do While Not mrec.Eof
                            ResetAllExplicitAccount = IIf(mrec("ResetAllAccountMode").Value = "Y", True, False)
                            RemoveExplicit = IIf(mrec("RemoveExplicitAccount").Value = "Y", True, False)
                            ResetExistAccount = IIf(mrec("ResetExistAccountMode").Value = "Y", True, False)
                            ModifyExistAccount = IIf(mrec("ModifyExistAccountMode").Value = "Y", True, False)
                            AllowInheritance = IIf(mrec("AllowInheritance").Value = "Y", True, False)
                            Copyinheritance = IIf(mrec("CopyInheritance").Value = "Y", True, False)
                            RemoveInheritance = IIf(mrec("RemoveInheritance").Value = "Y", True, False)
                            IncludeDescendants = IIf(mrec("IncludeDescendants").Value = "Y", True, False)
                            mrec.Movenext()

                        Loop
                        Catch exRead As Exception
                            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantApplyRulesSchedule")
                        End Try

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(mrec, True)

                    Else

                        CloseRecordsetEx(mrec)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(mcon)

                Else

                    CloseDBConnectionEx(mcon)

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantApplyRulesSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the export choice, format and path saved for the task; each output is set only from
    ''' a non-null column value.
    ''' </summary>
    Public Sub GetManagerExportdetailSchedule(ByVal Node As TreeNode, ByRef Export As String, ByRef ExportFormat As String, ByRef ExportPath As String)
        Dim mcon As Object = Nothing
        Dim mrec As Object = Nothing
        Dim mflag As Boolean = False
        Dim mflagData As Boolean = False
        Dim exp As String
        Dim expFormat As String
        Dim expPath As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                mcon = CreateObject("ADODB.Connection")
                mflag = OpenConnection(mcon, StartupModule.Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))

            Else

                mflag = OpenDBConnectionEx(mcon, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))

            End If

            If mflag = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mrec = CreateObject("ADODB.Recordset")
                    mflagData = OpenRecordSet(mrec, "Select * from [tblManagerScheduledReports] where [TaskName]=" & Quotes(Node.Name), mcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else

                    mflagData = mGlob.OpenRecordsetEx(mcon, mrec, "Select * from [ScheduletblManagerScheduledReports] where [TaskName]=" & Quotes(Node.Name))

                End If

                If mflagData = True Then

                    If Err.Number = 0 Then

                        ' Unlike the other readers, this loop has no inner handler, so a read
                        ' failure goes straight to the outer catch.
                        Do While Not mrec.Eof
                            exp = mrec("Export").value.ToString()
                            ' A null column leaves the caller's value untouched. Example: first
                            ' row Export "Y" with a null path, then a second row with path
                            ' "D:\Out" gives Export "Y" (unless the second row overrides it) and
                            ' ExportPath "D:\Out".
                            If IsDBNull(mrec("Export").value) = False Then
                                Export = exp
                            End If

                            expFormat = mrec("Export Format").value.ToString()
                            If IsDBNull(mrec("Export Format").value) = False Then
                                ExportFormat = expFormat
                            End If

                            expPath = mrec("Export Path").value.ToString()
                            If IsDBNull(mrec("Export Path").value) = False Then
                                ExportPath = expPath
                            End If
                            ' Advancing is required on every pass; without it Eof never becomes
                            ' true.
                            mrec.Movenext()

                        Loop

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(mrec, True)

                    Else

                        CloseRecordsetEx(mrec)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(mcon)

                Else

                    CloseDBConnectionEx(mcon)

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerExportdetailSchedule")
        End Try
    End Sub

    ''' <summary>
    ''' Fills objListView with the account names saved for strTaskName, reading from the database
    ''' named by strDBName instead of the manager database used by the other routines.
    ''' </summary>
    Public Sub LoadAccountsListForGrantTaskScheduler(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim mcon As Object = Nothing
        Dim mrec As Object = Nothing
        Dim mflag As Boolean = False
        Dim mflagData As Boolean = False

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                mcon = CreateObject("ADODB.Connection")
                ' strDBName is passed to both back ends as given, so the caller must supply a name
                ' suited to the active back end.
                mflag = OpenConnection(mcon, strDBName)

            Else

                mflag = OpenDBConnectionEx(mcon, strDBName)

            End If

            If mflag = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    mrec = CreateObject("ADODB.Recordset")
                    mflagData = OpenRecordSet(mrec, "Select * from [tblManagerAccountsList] where [TaskName]=" & Quotes(strTaskName), mcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

                Else

                    ' The SQL table name is the prefix returned by GetSQLTablesName, then
                    ' strResName, then tblManagerAccountsList; with a prefix P and strResName R
                    ' the query reads from [PRtblManagerAccountsList].
                    mflagData = mGlob.OpenRecordsetEx(mcon, mrec, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerAccountsList] where [TaskName]=" & Quotes(strTaskName))
                End If

                If mflagData = True Then

                    ' Here the loop does not check Err.Number; the inner handler logs read
                    ' failures so the recordset and connection are still closed.
                    Try
                    Do While Not mrec.Eof

                        ' Names already shown in the list are skipped, as is the placeholder "Same
                        ' as parent" in any letter case.
                        If ListItemPresent(objListView, mrec("Account Name").Value) = False And Not String.Equals(mrec("Account Name").Value, "Same as parent", StringComparison.InvariantCultureIgnoreCase) Then
                            ' The account name serves as both the item key and its visible text,
                            ' with an empty image key.
                            objListView.Items.Add(mrec("Account Name").Value, mrec("Account Name").Value, "")
                        End If

                        mrec.MoveNext()

                    Loop
                    Catch exRead As Exception
                        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForGrantTaskScheduler")
                    End Try

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        CloseRecordset(mrec, True)

                    Else

                        CloseRecordsetEx(mrec)

                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(mcon)

                Else

                    CloseDBConnectionEx(mcon)

                End If

            End If

        Catch ex As Exception
            ' Any failure outside the read loop ends up here and is only logged; items added
            ' before it stay in the ListView.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadAccountsListForGrantTaskScheduler")
        End Try
    End Sub

End Module
End Namespace
