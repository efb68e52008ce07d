' Supports the report export form with report-name checks, SQL Server connection handling, removal
' of task tables, reading a report's stored level options, and a recursive folder walk that logs
' permission checks to a text writer. Database failures are written to an error log instead of
' being thrown, so callers see them only as a False result or as ByRef outputs left unchanged. The
' options reader picks ADODB objects and helpers for an Access back end and the Ex helpers
' otherwise, and it closes with the same family it opened with. ValidatePath writes time stamps
' around TraverseDirectory, which carries one writer and one running folder count through its
' recursion by ByRef parameters.
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorManager

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks whether the report is an domain report.
    ''' </summary>
    ''' <param name="reportname">name of the report.</param>
    ''' <returns>TRUE or FALSE.</returns>
    Public Function IsOnlyDomainReport(ByVal reportname As String) As Boolean
        ' Only the seven listed names return True; any other name, including Nothing, falls to
        ' Case Else and returns False.
        Try
            Select Case reportname
                Case "Report1", "Report2", "Report3", "Report4", "Report5", "Report6", "Report7"
                    IsOnlyDomainReport = True
                Case Else
                    IsOnlyDomainReport = False
            End Select
        Catch ex As Exception
            ' If an error is logged here, the function result keeps its Boolean default of False.
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "IsOnlyDomainReport", "")
        End Try
    End Function

    Public Function ISCustomExport(ByVal reportname As String) As Boolean
        Try
            Select Case reportname
                Case "List of permiss"

            End Select

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ISCustomExport", "")
        End Try
    End Function

    ''' <summary>
    ''' Opens the SQL connection when using the back end SQL Server database; otherwise returns false.
    ''' </summary>
    ''' <param name="objConnectionObject">SQL connection object.</param>
    ''' <param name="strDatabaseName">the SQL database name.</param>
    ''' <returns>TRUE or FALSE.</returns>
    Public Function OpenSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean
        Dim blnRetVal As Boolean
        Dim strConnectionString As String

        blnRetVal = False
        Dim builder As New SqlConnectionStringBuilder

        strConnectionString = String.Empty
        Try

            ' Mode 1 signs in with the stored SQL login and password and mode 0 uses Windows
            ' integrated security. Any other value leaves the string empty, so Open throws and the
            ' catch returns False.
            If CurrentAuthMode = 1 Then
                strConnectionString = "Data Source=" & SQLServerName & _
                ";Initial Catalog=" & strDatabaseName & _
                ";User ID=" & SQLServerUserName & _
                ";Password=" & SQLServerUserPassword
            ElseIf CurrentAuthMode = 0 Then
                strConnectionString = "Data Source=" & SQLServerName & _
                ";Initial Catalog=" & strDatabaseName & ";" & "Integrated Security=SSPI"
            End If
            ' Any connection the caller's variable held before is replaced here without being
            ' closed.
            objConnectionObject = New SqlClient.SqlConnection(strConnectionString)
            Call objConnectionObject.Open()

            blnRetVal = True
        Catch Ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "OpenSQLConnection", "")
            blnRetVal = False
        Finally
            builder = Nothing
        End Try
        OpenSQLConnection = blnRetVal
    End Function

    ''' <summary>
    ''' Closes the SQL connection when using the back end SQL Server database; otherwise returns false.
    ''' </summary>
    ''' <param name="objConnectionObject">SQL connection object.</param>
    ''' <param name="SetNothing">Releases the connection object after closing.</param>
    ''' <returns>TRUE or FALSE.</returns>
    Public Function CloseSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        Dim blnRetVal As Boolean

        blnRetVal = False
        Try

            ' Only an open connection is closed and reported as True; a Nothing or already closed
            ' connection returns False without an error.
            If objConnectionObject IsNot Nothing Then
                If objConnectionObject.State = ConnectionState.Open Then
                    Call objConnectionObject.Close()
                    blnRetVal = True
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CloseSQLConnection", "")
            blnRetVal = False
        Finally
            ' Runs even after a failed close, and because the parameter is ByRef the caller's own
            ' variable becomes Nothing.
            If SetNothing Then
                objConnectionObject = Nothing
            End If
        End Try
        CloseSQLConnection = blnRetVal
    End Function

    Public Function DropTaskSQLTables_test(ByVal strDatabase As String) As Boolean
        Dim Conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strSQL As String = String.Empty

        Try
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If OpenDBConnectionEx(Conn, strDatabase) Then
                    'Using this sql we are retriving user defined tables.
                    strSQL = "Select name from sys.objects where name like " & Quotes(NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "%")
                    If OpenRecordsetEx(Conn, rs, strSQL) Then
                        ' Each matching name is dropped in turn as the recordset is walked, so the
                        ' drops run one statement at a time.
                        While Not rs.Eof
                            'Delete all the tables created in task database
                            Conn.Execute("Drop table [dbo]. [" & rs("name").Value & "]")
                            'Goto next record
                            rs.MoveNext()
                        End While
                        ' True is set only after the loop ends. A non-SQL Server back end, a
                        ' failed connection or a failed query leaves the result at False.
                        DropTaskSQLTables_test = True
                    End If
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(Conn)
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "DropSQLTables", "")
            ' On an error the recordset and connection are closed here, because the normal close
            ' calls above are skipped.
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(Conn)
        End Try
    End Function

    ''' <summary>
    ''' this function is temporary for using only.
    ''' </summary>
    Public Function DropTaskSQLTablesNew(ByVal strDatabase As String) As Boolean
        Dim Conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim strSQL As String = String.Empty

        Try
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If OpenDBConnectionEx(Conn, strDatabase) Then
                    'Using this sql we are retriving user defined tables.
                    strSQL = "Select name from sys.objects where name like " & Quotes(_dataHandler.Gstr_TableTimeStamp & "%")
                    If OpenRecordsetEx(Conn, rs, strSQL) Then
                        While Not rs.Eof
                            'Delete all the tables created in task database
                            Conn.Execute("Drop table [dbo]. [" & rs("name").Value & "]")
                            'Goto next record
                            rs.MoveNext()
                        End While
                        DropTaskSQLTablesNew = True
                    End If
                    CloseRecordsetEx(rs)
                End If
                CloseDBConnectionEx(Conn)
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "DropSQLTables", "")
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(Conn)
        End Try
    End Function

    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As Boolean, ByRef strValidate As String, ByRef strSkipCollection As String, ByRef ValdSMTPServer As String, ByRef ValdMailBody As String, ByRef ValdMailSubject As String, ByRef ValdFromAddress As String, ByRef ValdToAddress As String, ByRef CanHighlight As String, ByRef ItemsSelected As String, ByRef PermissionsSelected As String, ByRef AccountsSelected As String, ByRef CanIncludeErrors As String, ByRef ExcludeInheritance As Boolean, ByRef FilterConditions As String, ByRef CustomFields As String, ByRef blnIncludeMember As Boolean, ByRef blnUnknown As Boolean, ByRef blnDisabled As Boolean, ByRef blnExpired As Boolean, ByRef blnIncludefilesOwner As Boolean, Optional ByVal strTaskName As String = "", Optional ByRef blnGridGrouping As Boolean = True)

        ' Any runtime error jumps to L1, which logs it and resumes at L0 so that the cleanup still
        ' runs.
        On Error GoTo L1

        Dim objConnectionObject As Object = Nothing
        Dim recordset As Object = Nothing
        Dim strSQL As String
        Dim strASQL As String
        Dim blnRetVal As Boolean = False
        Dim bln As Boolean

        blnRetVal = False

        ' Only this output is reset. Every other ByRef output keeps the caller's value when no row
        ' is found, the query fails or both keys are empty.
        blnHideIdenticalPermissions = False

        ' The query runs when at least one of report ID or task name is given; with both empty
        ' nothing is read.
        If Not ISEmpty(strReportID) Or Not ISEmpty(strTaskName) Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnectionObject = VB.CreateObject("ADODB.Connection")
                blnRetVal = OpenConnection(objConnectionObject, strDBFullPath)
                ' For Access the table name is built without the resource-name part, so the
                ' caller's value is ignored.
                strResName = ""
            Else
                ' For the other back end, strDBFullPath is passed to OpenDBConnectionEx as its
                ' database argument.
                blnRetVal = OpenDBConnectionEx(objConnectionObject, strDBFullPath)
            End If

            If blnRetVal = True Then

                strASQL = Nothing

                ' With both keys given, for example report "R1" and task "T", the query becomes
                ' this SELECT followed by WHERE [ReportID] = quoted R1 AND [TaskName] = quoted T.
                strSQL = "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] "
                If ISEmpty(strReportID) = False Then
                    strASQL = " WHERE [ReportID] = " & Quotes(strReportID)
                End If
                ' With a report ID the task name is added to its filter; without one the query
                ' filters on task name only.
                If ISEmpty(strTaskName) = False Then
                    If Not (ISEmpty(strASQL)) Then

                        strASQL = strASQL & " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strASQL = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If

                strSQL = strSQL & strASQL

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    recordset = VB.CreateObject("ADODB.Recordset")
                    ' A forward-only, read-only server cursor is enough, because only the first
                    ' row is read.
                    blnRetVal = OpenRecordSet(recordset, strSQL, objConnectionObject, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer)
                Else
                    blnRetVal = OpenRecordsetEx(objConnectionObject, recordset, strSQL)
                End If

                If blnRetVal = True Then

                    ' Only the first matching row is used; any further rows are ignored.
                    If Not recordset.EOF Then

                        ' Flag columns count as True only when they hold "Y"; any other text, such
                        ' as "N", gives False.
                        blnHideIdenticalPermissions = VB.IIf(recordset("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeMembership = VB.IIf(recordset("Include Membership").Value = "Y", True, False)
                        blnIncludeSid = VB.IIf(recordset("Include SID").Value = "Y", True, False)

                        ' ToString turns a DBNull column into an empty string, so a missing text
                        ' value gives "" rather than an error.
                        strValidate = recordset("CanValidate").Value.ToString
                        strSkipCollection = recordset("SkipCollection").Value.ToString

                        ValdSMTPServer = recordset("ValdSMTPServer").Value.ToString
                        ValdMailBody = recordset("ValdMailBody").Value.ToString
                        ValdMailSubject = recordset("ValdMailSubject").Value.ToString
                        ValdFromAddress = recordset("ValdFromAddress").Value.ToString
                        ValdToAddress = recordset("ValdToAddress").Value.ToString

                        CanHighlight = VB.IIf(recordset("CanHighlight").Value = "Y", True, False)
                        ItemsSelected = recordset("ErrorDetails").Value.ToString
                        PermissionsSelected = recordset("PermissionDetails").Value.ToString
                        AccountsSelected = recordset("AccountDetails").Value.ToString

                        CanIncludeErrors = recordset("IncludeErrors").Value.ToString
                        FilterConditions = recordset("FilterConditions").Value.ToString
                        CustomFields = recordset("CustomFields").Value.ToString

                        ExcludeInheritance = VB.IIf(recordset("ExcludeInheritance").Value = "Y", True, False)
                        blnIncludeMember = VB.IIf(recordset("Include Member").Value = "Y", True, False)
                        ' These three columns are not Y/N text; their stored values are converted
                        ' to Boolean on assignment.
                        blnUnknown = recordset("Unknown").Value
                        blnDisabled = recordset("Disabled").Value
                        blnExpired = recordset("Expired").Value
                        blnIncludefilesOwner = VB.IIf(recordset("Include Files").Value = "Y", True, False)
                        blnGridGrouping = VB.IIf(recordset("IsGridGrouping").Value = "Y", True, False)

                    End If

                    ' The recordset is closed with the helper that matches the back end it was
                    ' opened with.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        bln = True
                        CloseRecordset(recordset, bln)
                    Else
                        CloseRecordsetEx(recordset)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnectionObject)
                Else
                    CloseDBConnectionEx(objConnectionObject)
                End If

            End If

        End If

' Reached after the normal path and after Resume L0, so an error during the read still closes
' whatever the variables still reference.
L0:     If recordset IsNot Nothing Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bln = True
                CloseRecordset(recordset, bln)
            Else
                CloseRecordsetEx(recordset)
            End If

        End If

        If objConnectionObject IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnectionObject)
            Else
                CloseDBConnectionEx(objConnectionObject)
            End If
        End If

        Exit Sub
' The error is logged under the "mGlob" tag, and Resume L0 clears it and goes on to the cleanup.
L1:     mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")

        Resume L0

    End Sub

    ''' <summary>
    ''' FolderCount is added to, not reset, so the caller's starting value carries over. Starting at
    ''' 0, a share with 3 subfolders that each hold 2 more ends at 9.
    ''' </summary>
    Public Sub ValidatePath(ByVal SharePath As String, ByRef FolderCount As ULong, ByRef Stt As StreamWriter)
        Try
            Stt.WriteLine("Started at: " & DateTime.Now)
            ' True makes the walk go down through every level below SharePath. Errors inside it
            ' are written to the log and not raised here, so the message box mostly shows writer
            ' failures.
            TraverseDirectory(True, SharePath, Stt, FolderCount)
            Stt.WriteLine("Ended at: " & DateTime.Now)
            Stt.WriteLine("Total Folders: " & FolderCount)
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
        Finally

        End Try
    End Sub

    Public Sub TraverseDirectory(ByVal blnEnumSubFolder As Boolean, ByVal targetDirectory As String, ByRef Sr As StreamWriter, ByRef FolderCount As ULong)
        ' A failing statement is skipped. If GetDirectories fails, for example on a denied or
        ' missing path, subdirectory stays Nothing and this folder adds nothing.
        On Error Resume Next
        Dim str As String
        Dim subdirectory As String() = Directory.GetDirectories(targetDirectory)
        'declare subdirectory as array of folders
        If Not subdirectory Is Nothing Then
            ' The starting folder itself is never counted or validated, only the folders below it.
            For Each str In subdirectory
                'set str as next element of folderpath
                If Not String.IsNullOrEmpty(str) Then
                    ' Adding an Integer to a ULong widens the sum to Decimal, so it is converted
                    ' back before it is stored.
                    FolderCount = Convert.ToUInt64(FolderCount + 1)
                    ValidateFolderPathPermissions(str, Sr)
                    If blnEnumSubFolder Then
                        ' The same writer and count are passed down, so nested folders add to one
                        ' total, and the recursion depth follows the folder depth.
                        TraverseDirectory(blnEnumSubFolder, str, Sr, FolderCount)
                    End If
                Else
                    ' An empty entry ends the loop, so the remaining entries of this folder are
                    ' not visited.
                    Exit For
                End If
                ' Err holds the last error from this folder's check or from its subtree, so it is
                ' written against the current path and then cleared for the next folder.
                If VB.Err.Number <> 0 Then
                    Sr.WriteLine("Folder Path " & str & " resulted in error :" & VB.Err.Description)
                    VB.Err.Clear()
                End If
            Next str
        End If
    End Sub


End Class
