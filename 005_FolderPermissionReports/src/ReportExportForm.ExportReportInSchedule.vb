' Runs scheduled report exports for the form. RunScheduledTask walks the scheduled rows in
' _reportSource and builds one timestamped run folder. For each row it sets the data handler's
' file name, path and format, and writes TaskInfo.txt and TaskStatus.txt around
' ExportVulnerabilityReport. ExportReportInSchedule sends one SQL statement either to a
' ScheduleExporter for file formats or to an SQLExportInfo for the "SQL" type, with a row cap
' taken from the auditor module unit count when the version is not full. Orderby maps the current
' tab to an ORDER BY clause. GetScheduledReportUserAndShareListProperties asks a Reports object
' whether a task's report needs user or share lists, after copying connection settings into
' ADConnectionManager.
Imports System.IO
Imports System.Data.SqlClient
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon


Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the export finishes without an exception. An empty SQLStatement
    ''' leaves result False without exporting, and any thrown error is logged and also gives False.
    ''' </summary>
    Private Function ExportReportInSchedule(ByVal ReportName As String, ByVal SQLStatement As String, ByVal DatabasePath As String, ByVal ExportPath As String, ByVal ExportType As String, ByVal SQLStatementProgress As String, Optional ByVal NoOfUsers As String = "") As Boolean

        ' True when the version is not full. It picks the row-capped path for the SQL type and is
        ' passed to the ScheduleExporter.
        Dim LngCount As Boolean
        Dim FilteredDict As Dictionary(Of String, String) = Nothing
        Dim SE As Pelvera.ReportServices.ScheduleExporter = Nothing
        ' Passed to every ScheduleExporter call and cleared in Finally.
        Dim sqlformat As Object = Nothing
        Dim result As Boolean = False
        Dim connsql As SqlClient.SqlConnection = Nothing
        Dim sqlad As SqlClient.SqlDataAdapter = Nothing
        Dim sqlds As DataSet = Nothing
        Try

            If Not ISEmpty(SQLStatement) Then

                Cursor.Current = Cursors.WaitCursor
                ' Colons, slashes and equals signs become hyphens before the name is used, e.g.
                ' "A/B: C" becomes "A-B- C".
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")
                FilteredDict = New Dictionary(Of String, String)

                With FilteredDict
                    ' A name that is empty leaves the filter dictionary empty rather than adding a
                    ' blank entry.
                    If Not String.IsNullOrEmpty(ReportName) Then
                        .Add("Report Name", ReportName)
                    End If
                End With

                If GB_FullVersion Then
                    LngCount = False
                Else
                    LngCount = True
                End If
                ' The SQL type skips the ScheduleExporter setup and is handled by the
                ' SQLExportInfo branch below.
                If ExportType = "SQL" Then
                Else
                    strTotalUnits = gstrAuditorModuleTotalUnits
                    strUnitDisplayName = gstrAuditorModuleUnitDisplayName
                    ' "Unlimited" maps to -1, meaning no row cap. A numeric string is converted
                    ' with CLng, and a non-numeric one throws into the Catch. An empty value falls
                    ' back to 10.
                    If strTotalUnits = "Unlimited" Then
                        lngTotalUnits = -1
                    ElseIf Not ISEmpty(strTotalUnits) Then
                        lngTotalUnits = CLng(strTotalUnits)
                    Else
                        lngTotalUnits = 10
                    End If
                    SE = New Pelvera.ReportServices.ScheduleExporter("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", ExportPath, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), LngCount, ReportName, Now.ToString, ExportType, sqlformat, FilteredDict, lngTotalUnits, Me.ReportGrid.ColumnCount, mGlob.gstrLicenseType)
                    ' With an Access back end, the exporter reads straight from DatabasePath. Exit
                    ' Try skips the SQL Server branch below while Finally still runs.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        SE.ScheduleReportExportMDB(sqlformat, DatabasePath, SQLStatement)
                        SE.EndCustomExportprocess(sqlformat, String.Empty)
                        result = True
                        Exit Try
                    End If
                End If

                If ExportType = "SQL" Then
                    ' A new SQLExportInfo is made only when none is held. It is set to Nothing at
                    ' the end of this branch, so each SQL-type call normally builds a fresh one.
                    If _sqlExporter Is Nothing Then _sqlExporter = New SQLExportInfo
                    _sqlExporter.UpdateSelectQueryWithCustomDetails(SQLStatement, SQLExportTimeStamp, _taskName)
                    strTotalUnits = gstrAuditorModuleTotalUnits
                    strUnitDisplayName = gstrAuditorModuleUnitDisplayName
                    If strTotalUnits = "Unlimited" Then
                        lngTotalUnits = -1
                    ElseIf Not ISEmpty(strTotalUnits) Then
                        lngTotalUnits = CLng(strTotalUnits)
                    Else
                        lngTotalUnits = 10
                    End If
                    _sqlExporter.lngTotalUnits = lngTotalUnits
                    _sqlExporter.strUnitDisplayName = gstrAuditorModuleUnitDisplayName

                    ' In the full version the exporter runs the statement itself. Otherwise the
                    ' statement is run here with a row cap and the filled table is handed over.
                    If Not LngCount Then
                        Call _sqlExporter.ExportTOSQLInScheduleMode(_dataHandler.GStr_FileName, SQLStatement, SQLExportTimeStamp, _taskName)
                    Else
                        OpenSQLConnection(connsql, DatabasePath)

                        sqlad = New SqlClient.SqlDataAdapter(SQLStatement, connsql)
                        sqlds = New System.Data.DataSet


                        ' Fill with start record 0 and lngTotalUnits as the maximum caps the rows,
                        ' e.g. 10 units lets only the first 10 rows reach the export. A value of
                        ' -1 fills every row.
                        If Not lngTotalUnits = -1 Then
                            sqlad.Fill(sqlds, 0, lngTotalUnits, "ResultTable")
                        Else
                            sqlad.Fill(sqlds, "ResultTable")
                        End If


                        Call _sqlExporter.ExportDataTableTOSQL(sqlds.Tables("ResultTable"), _dataHandler.GStr_FileName, SQLExportTimeStamp, _taskName)
                        ' Finally still disposes the connection, adapter and dataset if any step
                        ' above throws.
                        connsql.Close()
                    End If
                    _sqlExporter = Nothing
                Else
                    ' Non-SQL types on a SQL Server back end: the exporter gets the database,
                    ' server, auth mode and credentials from ADConnectionManager and runs the
                    ' statement there.
                    SE.ScheduleReportExportSQL(sqlformat, SQLStatement, ADConnectionManager.GetSQLDBName, ADConnectionManager.SQLServerName, CType(ADConnectionManager.CurrentAuthMode, mGlob.AuthenticationMode), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword)
                    SE.EndCustomExportprocess(sqlformat, String.Empty)

                End If
                FilteredDict = Nothing
                SE = Nothing
                result = True

            End If
        Catch ex As Exception
            ' In a Catch block the VB Err object reflects the caught exception, so its number and
            ' description are logged.
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ExportReportInSchedule")
            result = False
        Finally
            If connsql IsNot Nothing Then connsql.Dispose()
            If sqlds IsNot Nothing Then sqlds.Dispose()
            If sqlad IsNot Nothing Then sqlad.Dispose()
            ' Assigning the function name in Finally sets the returned value on every path,
            ' including the Exit Try and Catch paths.
            ExportReportInSchedule = result
            FilteredDict = Nothing
            SE = Nothing
            sqlformat = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns an ORDER BY clause with a leading space, ready to append to a query, keyed by
    ''' GStr_Tab with "Reports-" removed. For example, "Reports-Report223" selects the Folder/File
    ''' column order. Any other tab gives an empty string.
    ''' </summary>
    Function Orderby() As String

        Dim OrderbyStr As String = String.Empty

        With _dataHandler
            Select Case Replace(.GStr_Tab, "Reports-", "")

                Case "Report222"
                    OrderbyStr = " ORDER BY [Full Path], [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
                Case "Report223"
                    OrderbyStr = " ORDER BY [Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
                Case "Report224"
                    OrderbyStr = " ORDER BY  [Full Path], [Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions]"
                Case "Report225"
                    OrderbyStr = " ORDER BY [Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions] "
            End Select
        End With

        Orderby = OrderbyStr

    End Function

    ''' <summary>
    ''' Opens either the Jet database file NTFSSAInfo.src or the SQL Server database, then reads the
    ''' task's rows sorted by Report Name. Only the first row's report is checked. A flag the caller
    ''' passes as Nothing is left untouched, so callers opt into each check by passing a non-Nothing
    ''' variable.
    ''' </summary>
    Private Sub GetScheduledReportUserAndShareListProperties(ByRef TaskName As String, ByRef ReportName As String, Optional ByRef IsUsersListRequired As Object = Nothing, Optional ByRef IsSharesListRequired As Object = Nothing)
        Dim adoConn As Object = Nothing
        Dim rptObj As Object
        Dim adoRs As Object = Nothing
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConn = CreateObject("ADODB.Connection")
                adoConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
            Else
                OpenDBConnectionEx(adoConn, ADConnectionManager.GetSQLDBName())
            End If
            ' State is used as a Boolean, so any nonzero (open) state continues.
            If adoConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRs = CreateObject("ADODB.Recordset")
                    ' Cursor type 0 and lock type 1 are ADO's forward-only and read-only settings.
                    adoRs.Open("Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [tblScheduledReports] where taskname=" & Quotes(TaskName) & " order by [Report Name]", adoConn, 0, 1)
                Else
                    ' On SQL Server the table name carries the prefix from GetSQLTablesName before
                    ' "InfotblScheduledReports".
                    OpenRecordsetEx(adoConn, adoRs, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer] from [" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduledReports] where taskname=" & Quotes(TaskName) & " order by [Report Name]")
                End If
                If adoRs.State Then
                    If Not adoRs.EOF Then
                        rptObj = New Reports
                        ' Copied so the Reports methods use the same back end, server, credentials
                        ' and auth mode as this form.
                        ADConnectionManager.BackEndDatabase = BackEndDatabase
                        ADConnectionManager.SQLServerName = SQLServerName
                        ADConnectionManager.SQLServerUserName = SQLServerUserName
                        ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                        ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                        If Not IsNothing(IsUsersListRequired) Then
                            ' Set to False first, so the flag holds False if the Reports call
                            ' throws before assigning.
                            IsUsersListRequired = False
                            IsUsersListRequired = rptObj.IsUsersListSelectionRequiredForSecurityVulnerabilities(adoRs("Report Name").Value)
                        End If
                        If Not IsNothing(IsSharesListRequired) Then
                            IsSharesListRequired = False
                            IsSharesListRequired = rptObj.IsSharesListSelectionRequiredForSecurityVulnerabilities(adoRs("Report Name").Value)
                        End If
                        rptObj = Nothing
                    End If
                    adoRs.Close()
                End If
                adoConn.Close()
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, and the caller's flags keep whatever values were
            ' set before the failure.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Mglob", "GetScheduledReportUserAndShareListPropertiesForSecurityVulnerabilities")
        Finally
            If adoRs IsNot Nothing Then
                If adoRs.State Then adoRs.Close()
                adoRs = Nothing
            End If
            If adoConn.State Then adoConn.Close()
            adoConn = Nothing
            rptObj = Nothing
        End Try
    End Sub


#Region "Execute the exporting process at the specified time"

    ''' <summary>
    ''' Processes every remaining row of _reportSource into one shared run folder. With On Error
    ''' Resume Next a failing statement is skipped and the loop goes on, so one row's failure does
    ''' not stop the rest.
    ''' </summary>
    Private Sub RunScheduledTask()
        On Error Resume Next
        Dim rptObj As Object
        Dim gstrExportPath2 As String

        With _dataHandler
            gstrExportPath2 = _reportSource("Export Path").value & "\" & _taskName
            ' MkDir raises an error when the folder already exists. Err.Clear discards it so it
            ' does not linger in Err.
            MkDir(gstrExportPath2)
            Err.Clear()

            ' The run folder is named with the date as yyyy-MM-dd followed by the time of day with
            ' colons turned into dots, because colons are not valid in folder names. It is
            ' computed once, so every row of the run writes into the same folder.
            .Gstr_ExportPath = gstrExportPath2 + "\" + Format(Today(), "yyyy-MM-dd") + " " + Replace(TimeOfDay, ":", ".")

            If (Not System.IO.Directory.Exists(.Gstr_ExportPath)) Then
                System.IO.Directory.CreateDirectory(.Gstr_ExportPath)
            End If
            While Not _reportSource.EOF
                rptObj = New Reports
                rptObj.GObj_DataHandler = _dataHandler
                ADConnectionManager.BackEndDatabase = BackEndDatabase
                ADConnectionManager.SQLServerName = SQLServerName
                ADConnectionManager.SQLServerUserName = SQLServerUserName
                ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                ' The file name comes from Reports.GetReportName for the row's Report Name. The
                ' connection settings are copied into ADConnectionManager just before this call.
                .GStr_FileName = rptObj.GetReportName(_reportSource("Report Name").value)
                rptObj = Nothing
                .GStr_Path = .Gstr_ExportPath & "\"
                .Gstr_ExportFormat = _reportSource("Export Format").value
                ' A printer is set only when Print is "Y"; otherwise _printerName is cleared so an
                ' earlier row's printer is not reused.
                If (_reportSource("Print").value = "Y") Then _printerName = _reportSource("Printer").value Else _printerName = String.Empty

                ValidatorInfo = New ValidatorStreamInfo
                ' TaskInfo.txt is opened for appending, so each row's entries build up in the
                ' shared folder. The stream stays open through ExportVulnerabilityReport and is
                ' closed only after the end time is written.
                ValidatorInfo.OpenStream = New StreamWriter(.GStr_Path & "TaskInfo.txt", True)
                mGlob.InitTaskLog(.GStr_Path & "TaskInfo.txt", ValidatorInfo.OpenStream)
                ValidatorInfo.OpenStream.WriteLine("Task Name: " & _taskName)
                ValidatorInfo.TaskStartTime = DateTime.Now.ToLocalTime.ToString
                ValidatorInfo.OpenStream.WriteLine("Started at: " & ValidatorInfo.TaskStartTime)
                ValidatorInfo.OpenStream.WriteLine()

                ' TaskStatus.txt is overwritten with the start time and closed before the export
                ' begins.
                ValidatorInfo.OpenTaskUpdaterStream = New StreamWriter(Path.Combine(.GStr_Path, "TaskStatus.txt"), False)
                ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task started at: " & ValidatorInfo.TaskStartTime)
                ValidatorInfo.OpenTaskUpdaterStream.WriteLine()
                ValidatorInfo.OpenTaskUpdaterStream.Close()


                Call ExportVulnerabilityReport(_reportSource("Email").value, _reportSource("Email Format").value, _reportSource("To Address").value, _reportSource("From Address").value, _reportSource("Mail Subject").value, _reportSource("Mail Body").value, _reportSource("SMTP Server").value, _reportSource("Is Zip").value)

                ' On an Access back end, .ark files left in the path are deleted. When none exist,
                ' Kill raises an error, which On Error Resume Next skips.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then Kill(.GStr_Path & "*.ark")
                ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime.ToString
                ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime)
                ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed)
                ValidatorInfo.OpenStream.Flush()
                ValidatorInfo.OpenStream.Close()

                ' If TaskStatus.txt no longer exists after the export, it is rewritten with both
                ' start and end times. Otherwise only the end lines are appended.
                If Not File.Exists(Path.Combine(.GStr_Path, "TaskStatus.txt")) Then
                    ValidatorInfo.OpenTaskUpdaterStream = New StreamWriter(Path.Combine(.GStr_Path, "TaskStatus.txt"), False)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task started at: " & ValidatorInfo.TaskStartTime)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task ended at: " & ValidatorInfo.TaskEndTime)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed)
                    ValidatorInfo.OpenTaskUpdaterStream.Close()
                Else
                    ValidatorInfo.OpenTaskUpdaterStream = New StreamWriter(Path.Combine(.GStr_Path, "TaskStatus.txt"), True)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine()
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task ended at: " & ValidatorInfo.TaskEndTime)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed)
                    ValidatorInfo.OpenTaskUpdaterStream.Close()
                End If
                ' Advances to the next scheduled row. Without this the loop would never reach EOF.
                _reportSource.MoveNext()
            End While

            ' Runs once after all rows, for the database name returned by SingleSQLDbName(".").
            DropTaskSQLTables_test(_dataHandler.SingleSQLDbName("."))

        End With

    End Sub

#End Region

End Class
