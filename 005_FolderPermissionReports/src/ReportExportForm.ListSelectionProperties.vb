' Reads a scheduled task's saved report settings from a Jet database file or a SQL Server
' database, chosen by DataAccessHelper.BackEndDatabase. GetUserAndShareListSelectionProperties
' checks one report of a task and returns, through optional ByRef arguments, its category and
' whether user and share lists must be picked. SaveAccountsList copies the task's stored account
' rows into a task- and time-stamp-named table in the reports database, and DeleteTempDB clears
' .ark files from a folder. Each method opens and closes its own ADO objects; the first and last
' log errors, while SaveAccountsList only closes its objects and lets exceptions propagate.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits Form

    ''' <summary>
    ''' Each optional argument is written only when the caller passed a non-Nothing value, so
    ''' omitted ones stay Nothing. Only the first row is read, which is the alphabetically first
    ''' Report Name because of the ORDER BY and there is no MoveNext; an unknown task leaves every
    ''' argument unchanged.
    ''' </summary>
    Private Sub GetUserAndShareListSelectionProperties(ByRef taskName As String, ByRef reportName As String, Optional ByRef categoryId As Object = Nothing, Optional ByRef usersListRequired As Object = Nothing, _
   Optional ByRef sharesListRequired As Object = Nothing)
        Dim conn As Object = Nothing
        Dim reports As Object
        Dim rs As Object = Nothing

        Dim category As ReportCategory
        Dim logFileName As String

        Try
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conn = CreateObject("ADODB.Connection")
                conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
            Else
                mGlob.OpenDBConnectionEx(conn, ADConnectionManager.GetSQLDBName)
            End If
            ' ADO State is 0 when closed, so a nonzero value lets the query run only on an open
            ' connection.
            If conn.State Then
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    ' Cursor type 0 and lock type 1 are ADO's forward-only and read-only settings,
                    ' enough for reading a single row.
                    Call rs.Open("Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] " & _
                       "from [tblScheduledReports] where taskname=" & mGlob.Quotes(taskName) & _
                                 " order by [Report Name]", conn, 0, 1)
                Else
                    ' SQL Server table names carry the GetSQLTablesName prefix followed by "Info",
                    ' whereas the Jet file uses the bare name.
                    mGlob.OpenRecordsetEx(conn, rs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] " & _
                       "from [" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduledReports] where taskname=" & mGlob.Quotes(taskName) & _
                                 " order by [Report Name]")
                End If
                If rs.State Then
                    If Not rs.EOF Then
                        reports = New NTFSAuditorManager.Reports
                        ' ADConnectionManager is given the same backend and credentials as
                        ' DataAccessHelper before the category lookups run.
                        ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
                        ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
                        ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
                        ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
                        ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

                        category = ReportCategory.BuiltinReportCategory_Unknown


                        category = reports.GetReportCategoryIDForReport(rs("Report Name").Value)
                        If Not IsNothing(categoryId) Then categoryId = category

                        ' For these two categories neither list is ever needed, so both flags are
                        ' set False without asking Reports.
                        If category = ReportCategory.BuiltinReportCategory_Unknown Or category = ReportCategory.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS Then
                            If Not IsNothing(usersListRequired) Then usersListRequired = False
                            If Not IsNothing(sharesListRequired) Then sharesListRequired = False
                        Else
                            If Not IsNothing(usersListRequired) Then
                                usersListRequired = False
                                usersListRequired = reports.IsUsersListSelectionRequired(rs("Report Name").Value)
                            End If
                            If Not IsNothing(sharesListRequired) Then
                                sharesListRequired = False
                                sharesListRequired = reports.IsSharesListSelectionRequired(rs("Report Name").Value)
                            End If
                        End If
                        reports = Nothing

                    End If
                    rs.Close()
                End If
                conn.Close()
            End If
        Catch ex As Exception
            logFileName = "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            ' Err.Number and Err.Description hold the caught exception's details, and the log goes
            ' into the report export folder.
            DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath(logFileName), Err.Number, Err.Description, "Mglob", "GetScheduledReportUserAndShareListSelectionProperties", "")
        Finally
            If Not IsNothing(rs) Then
                If rs.State Then rs.Close()
                rs = Nothing
            End If

            If conn.State Then conn.Close()
            conn = Nothing
            reports = Nothing
        End Try
    End Sub

    Private Sub DeleteTempDB(ByRef folderPath As String)
        ' The folder is logged before any deletion with the current Err.Number.
        mGlob.WriteToLog(Err.Number, folderPath, "Schedule", "DeleteTempDB")
        Try
            ' Directory.GetFiles with a pattern searches only the top folder, so .ark files in
            ' subfolders stay.
            For Each filePath As String In Directory.GetFiles(folderPath, "*.ark")
                Try
                    System.IO.File.Delete(filePath)
                    If System.IO.File.Exists(folderPath) = True Then
                        Kill(filePath)
                    End If
                Catch ex As Exception
                    ' A failure on one file is logged and the loop moves on, so the remaining
                    ' files are still tried.
                    mGlob.WriteToLog(Err.Number, ex.Message, "Schedule", "DeleteTempDB")
                    Continue For
                End Try


            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "Schedule", "DeleteTempDB")

        End Try
    End Sub

    ''' <summary>
    ''' Depends on the form fields _taskName, _reportSource and _dataHandler; the current Report
    ''' Name in _reportSource filters the source rows by ReportID.
    ''' </summary>
    Private Sub SaveAccountsList()
        Dim conn = Nothing
        Dim reportsConn = Nothing
        Dim rsTask = Nothing
        ' The ADO objects are created before Try so the Finally block always has objects to test.
        conn = CreateObject("ADODB.Connection")
        reportsConn = CreateObject("ADODB.Connection")
        rsTask = CreateObject("ADODB.Recordset")
        Dim tablePrefix As String = String.Empty
        Try
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
            reportsConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        Else
            mGlob.OpenDBConnectionEx(conn, ADConnectionManager.GetSQLDBName)
            mGlob.OpenDBConnectionEx(reportsConn, _dataHandler.SingleSQLDbName("Reports"))
            ' tablePrefix stays empty on Jet, so the source table there is plain tblAccountsList.
            tablePrefix = ADConnectionManager.GetSQLTablesName() & "Info"
        End If
        If conn.State And reportsConn.State Then
            Call rsTask.Open("Select * from [" & tablePrefix & "tblAccountsList] " & _
                                                    "where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), conn, 0, 1)
            If rsTask.State Then
                While Not rsTask.EOF
                    ' The target name joins the SQL tables prefix, the task name and time stamp
                    ' strings from _dataHandler, e.g. parts "A", "B", "C" give
                    ' [ABCtblAccountsList]; TaskName comes from _taskName while the other three
                    ' columns are copied from the source row, each wrapped by mGlob.Quotes.
                    reportsConn.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblAccountsList] ([TaskName],[ReportID],[ServerName],[Account Name]) " & _
                       "values (" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(rsTask("ReportID").value) & "," & mGlob.Quotes(rsTask("ServerName").value) & "," & mGlob.Quotes(rsTask("Account Name").value) & ")")
                    rsTask.MoveNext()
                End While
                rsTask.Close()
            End If
            conn.Close()
        End If
        Finally
            ' Closes whatever is still open after an exception or early exit; reportsConn is
            ' closed only here on the normal path.
            If rsTask.State Then rsTask.Close()
            If conn.State Then conn.Close()
            If reportsConn.State Then reportsConn.Close()
        End Try
        conn = Nothing
        rsTask = Nothing
        reportsConn = Nothing
    End Sub

End Class
