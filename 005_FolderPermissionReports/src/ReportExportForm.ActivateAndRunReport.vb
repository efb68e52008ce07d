' Runs one scheduled report task without user input. When the form activates, it reads the task's
' rows from the scheduled-reports table, copies the back-end connection settings into
' ADConnectionManager and sends control down one export route. On the _exportCount 2 route,
' GetSelectionPropertiesAsync makes one time-stamped run folder, writes TaskInfo.txt and
' TaskStatus.txt, and calls LoadScheduledTaskAsync once per row. That method prepares the report
' database and the selections, then awaits RunReportAsync, which reads the stored options, may
' validate the share folders, collects permissions, and exports or mails the result per back end
' (MSAccess or SQL Server) and per report type. The methods share _dataHandler, _reportSource,
' ValidatorInfo and the status boxes, so Activate_Renamed must set up _dataHandler and open the
' recordset first. The recordset's current row tells each later step which report it is handling.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.ReportServices
Imports Pelvera.DirectoryServices
Imports System.Drawing.Printing

Partial Friend Class ReportExportForm

    ''' <summary>
    ''' Runs the scheduled task once when the form activates. It loads the task's rows, copies the
    ''' backend connection settings, and then chooses an export route from _folderPath or else
    ''' _exportCount. Shown starts it too: Mono raises no Activated where no window manager runs
    ''' (Xvfb), and _isLoading keeps it to one run.
    ''' </summary>
    Private Async Sub Activate_Renamed() Handles MyBase.Activated, MyBase.Shown

        ' The run goes ahead only when _isCancelled is True; when it is False, End stops the whole
        ' process at once, so nothing after it runs, not even the start log line.
        If Not _isCancelled Then
            End
        End If
        ' _isLoading is set just below and is never cleared in this method. Whichever of Activated
        ' or Shown arrives second returns here without starting a second run, and so does any
        ' reactivation while the awaits below are pending.
        If _isLoading Then
            Exit Sub
        End If

        Try

            _isLoading = True

            ' The start line and the end line bracket the whole run with the task name, and both
            ' go to the same error log under the application's current path.
            DataAccessHelper.WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Schedule Start - " & _taskName, "Schedule", "Activate", Nothing)

            HideCaret(txtStatus.Handle.ToInt32())
            HideCaret(txtFolderName.Handle.ToInt32())

            ' Both queries lower-case TaskName and the lowered _taskName, so a task stored as
            ' 'Weekly' is found when _taskName is 'WEEKLY'. On SQL Server the table name is
            ' GetSQLTablesName's prefix followed by InfotblScheduledReports. The recordset stays
            ' open on its first row, and the later methods read their columns from its current
            ' row.
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _reportSource.Open("Select * From tblScheduledReports Where lcase(TaskName) = " & mGlob.Quotes(LCase(_taskName)), _connection, 0, 1)
            Else
                _reportSource.Open("Select * From [" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduledReports] Where LOWER(TaskName) = " & mGlob.Quotes(LCase(_taskName)), _connection, 0, 1)
            End If

            ' A fresh handler per run holds the state the later methods read and write: export
            ' path, table stamp, format and file name. The five ADConnectionManager assignments
            ' copy DataAccessHelper's back-end settings, and the same copy recurs before every new
            ' Reports object below, so each one sees the settings current at that moment.
            _dataHandler = New NTFSAuditorManager.DataHandler
            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            ' GFrm and GGrid point the handler at this form and its grid. LoadScheduledTaskAsync
            ' depends on GFrm being this form when it clears ReportGrid through the handler.
            With _dataHandler
                .GStr_Interactive = "N"
                .GFrm = Me
                .GGrid = ReportGrid
            End With

            ' A standard task of the catalogue's reports (category 1) runs below as a built-in one,
            ' through ExportReports2.
            If _folderPath = "Standard" And _exportCount = 0 Then
                ' This branch runs only for a Standard task with _exportCount 0. The tests run in
                ' order and only the first match runs. A Standard task with _exportCount 2 fails
                ' this test and the three path tests, so it reaches the _exportCount 2 branch. A
                ' combination that matches nothing, such as an unlisted path with _exportCount 3,
                ' exports nothing but still logs the end and closes the form.
                ExportReports()

            ElseIf _folderPath = "Server" Then
                ' A Server task takes the same ExportReports route whatever value _exportCount
                ' holds.
                ExportReports()

            ElseIf _folderPath = "Security Vulnerabilities" Then

                ' Only SQL Server runs get a fresh table stamp here; on MSAccess,
                ' Gstr_TableTimeStamp stays as the new handler has it.
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' The stamp is 14 digits: the date as yyyyMMdd followed by the time as hhmmss,
                    ' where hh is the 12-hour clock. It is appended to Gstr_TableTaskName to name
                    ' the run's tables. SQLExportTimeStamp keeps the full date-and-time text and
                    ' is passed later to the SQL exports in RunReportAsync.
                    _dataHandler.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim & Format(TimeOfDay, "hhmmss")
                    DataAccessHelper.SQLExportTimeStamp = Date.Now.ToString()
                End If

                ' DeleteTempDB runs after RunScheduledTask, on whatever export path the handler
                ' holds once that call returns.
                RunScheduledTask()
                DeleteTempDB(_dataHandler.Gstr_ExportPath)

            ElseIf _exportCount = 1 Then
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    _dataHandler.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim & Format(TimeOfDay, "hhmmss")
                    DataAccessHelper.SQLExportTimeStamp = Date.Now.ToString()
                End If

                ' ExportReports2 is the _exportCount 1 route, reached only when _folderPath is
                ' none of the three named values.
                ExportReports2()

            ElseIf _exportCount = 2 Then

                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    _dataHandler.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim & Format(TimeOfDay, "hhmmss")
                    DataAccessHelper.SQLExportTimeStamp = Date.Now.ToString()
                End If

                ' This handler is Async Sub, so the form's message loop keeps running while this
                ' await is pending. Status text updates show during that time, and further
                ' Activated events reach the _isLoading guard. The folder clean-up on the next
                ' line waits until every row has been handled.
                Await GetSelectionPropertiesAsync()
                DeleteTempDB(_dataHandler.Gstr_ExportPath)

            End If

            ' The handler is released and the end log written only after the chosen route returned
            ' normally.
            _dataHandler = Nothing

            DataAccessHelper.WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Schedule End - " & _taskName, "Schedule", "Activate", Nothing)

            ' Close is reached only when every step returned normally. An exception skips both the
            ' end log line and Close, and the catch only records the message, so the form then
            ' stays open.
            Me.Close()

        Catch ex As Exception
            DataAccessHelper.WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, ex.Message, "Schedule", "Activate", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the _exportCount 2 route by building one run folder for the whole task. It then
    ''' takes each row of _reportSource, from the current position to EOF, writes the task logs and
    ''' awaits LoadScheduledTaskAsync, which reads that row's columns through the same recordset.
    ''' After the loop it drops the task's SQL tables using SingleSQLDbName("."). Any exception ends
    ''' the loop and is logged, the TaskInfo stream is closed if it is open, and the remaining rows
    ''' are not run.
    ''' </summary>
    Private Async Function GetSelectionPropertiesAsync() As Task

        Dim reports As Object = New NTFSAuditorManager.Reports

        Try
            Dim strExportPath As String

            With _dataHandler
                ' The run folder is '<Export Path>\<task name>\<yyyy-MM-dd> <time>'. With export
                ' path D:\Out, task Weekly and a time whose CStr text is 10:15:30 AM, the last
                ' part ends in 10.15.30 AM, because the colons become dots. The time text follows
                ' the current culture's format.
                strExportPath = _reportSource("Export Path").value & "\" & _taskName
                .Gstr_ExportPath = strExportPath & "\" & Format(Today, "yyyy-MM-dd") & " " & Replace(CStr(TimeOfDay), ":", ".")
                ' Every row of the task writes into this one folder, so the reports, TaskInfo.txt
                ' and TaskStatus.txt of all rows sit side by side.
                If Not IO.Directory.Exists(.Gstr_ExportPath) Then
                    IO.Directory.CreateDirectory(.Gstr_ExportPath)
                End If

                ' The loop starts at the recordset's current row, which is the first row after the
                ' Open in Activate_Renamed. MoveNext at the end is the only advance, so an
                ' exception before it stops on that row.
                Do While Not _reportSource.EOF

                    ' This Reports object exists only to turn the row's report name into
                    ' GStr_FileName and is released right away. The connection settings are copied
                    ' first so that it sees them.
                    reports = New NTFSAuditorManager.Reports
                    reports.GObj_DataHandler = _dataHandler
                    ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
                    ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
                    ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
                    ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
                    ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

                    .GStr_FileName = reports.GetReportName(_reportSource("Report Name").value)
                    reports = Nothing

                    ' GStr_Path is the run folder with a trailing backslash, so the text file
                    ' names below can be concatenated directly onto it.
                    .GStr_Path = .Gstr_ExportPath & "\"
                    .Gstr_ExportFormat = _reportSource("Export Format").value

                    ' Only the exact value 'Y' selects the row's printer. Any other value clears
                    ' _printerName, and LoadScheduledTaskAsync then skips its printer check.
                    If _reportSource("Print").value = "Y" Then
                        _printerName = _reportSource("Printer").value
                    Else
                        _printerName = String.Empty
                    End If

                    ' A new ValidatorStreamInfo per row holds that row's start and end times and
                    ' its streams; RunReportAsync also hands it to Reports and writes to its
                    ' validator stream. TaskInfo.txt is opened in append mode, so each row adds
                    ' its own block after the previous row's.
                    ValidatorInfo = New ValidatorStreamInfo
                    ValidatorInfo.OpenStream = New IO.StreamWriter(.GStr_Path & "TaskInfo.txt", True)
                    NTFSSecurityManagementSuiteCommon.mGlob.InitTaskLog(.GStr_Path & "TaskInfo.txt", ValidatorInfo.OpenStream)
                    ValidatorInfo.OpenStream.WriteLine("Task Name: " & _taskName)
                    ValidatorInfo.TaskStartTime = DateTime.Now.ToLocalTime().ToString()
                    ValidatorInfo.OpenStream.WriteLine("Started at: " & ValidatorInfo.TaskStartTime)
                    ValidatorInfo.OpenStream.WriteLine()

                    ' TaskStatus.txt is overwritten and closed at once, so while the report runs
                    ' it holds only this row's start line. The end lines are added after the await
                    ' below.
                    ValidatorInfo.OpenTaskUpdaterStream = New IO.StreamWriter(IO.Path.Combine(.GStr_Path, "TaskStatus.txt"), False)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task started at: " & ValidatorInfo.TaskStartTime)
                    ValidatorInfo.OpenTaskUpdaterStream.WriteLine()
                    ValidatorInfo.OpenTaskUpdaterStream.Close()

                    ' The eight mail and zip settings come from the current row and are passed by
                    ' value. Inside the call, the report name and the Export flag are read again
                    ' from this same row, so the recordset must not move while the call runs.
                    Await LoadScheduledTaskAsync(_reportSource("Email").value, _reportSource("Email Format").value, _reportSource("To Address").value, _reportSource("From Address").value, _reportSource("Mail Subject").value, _reportSource("Mail Body").value, _reportSource("SMTP Server").value, _reportSource("Is Zip").value)

                    ' On MSAccess back ends the .ark files left in the run folder are deleted
                    ' after each row. Kill throws when no file matches, and that exception goes to
                    ' the catch below.
                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Kill(.GStr_Path & "*.ark")
                    End If

                    ' The end time and elapsed time close this row's TaskInfo block. The stream is
                    ' then closed, so the next row opens a fresh writer on the same file.
                    ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime().ToString()
                    ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime)
                    ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed())
                    ValidatorInfo.OpenStream.Flush()
                    ValidatorInfo.OpenStream.Close()

                    ' If TaskStatus.txt no longer exists, it is written again with start, end and
                    ' elapsed lines. Otherwise the end lines are appended, after a blank line, to
                    ' the start line written above.
                    If Not IO.File.Exists(IO.Path.Combine(.GStr_Path, "TaskStatus.txt")) Then
                        ValidatorInfo.OpenTaskUpdaterStream = New IO.StreamWriter(IO.Path.Combine(.GStr_Path, "TaskStatus.txt"), False)
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task started at: " & ValidatorInfo.TaskStartTime)
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task ended at: " & ValidatorInfo.TaskEndTime)
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed())
                        ValidatorInfo.OpenTaskUpdaterStream.Close()
                    Else
                        ValidatorInfo.OpenTaskUpdaterStream = New IO.StreamWriter(IO.Path.Combine(.GStr_Path, "TaskStatus.txt"), True)
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine()
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Task ended at: " & ValidatorInfo.TaskEndTime)
                        ValidatorInfo.OpenTaskUpdaterStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed())
                        ValidatorInfo.OpenTaskUpdaterStream.Close()
                    End If

                    _reportSource.MoveNext()
                Loop

                ' This runs once after all rows, and only when the loop finished without an
                ' exception, because the catch path skips it.
                DropTaskSQLTables_test(_dataHandler.SingleSQLDbName("."))
            End With

        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception here, because Visual
            ' Basic fills the Err object when a Catch block takes an exception.
            DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "CollectBuiltinPermissionsReport", Nothing)
            ' Only the TaskInfo stream needs closing here; each TaskStatus writer is closed right
            ' after it is written.
            If ValidatorInfo IsNot Nothing AndAlso ValidatorInfo.OpenStream IsNot Nothing Then ValidatorInfo.OpenStream.Close()
        End Try

    End Function

    ''' <summary>
    ''' Runs one row's report. It checks the printer, prepares the report database, saves the
    ''' report-level options and any user or share list, and awaits RunReportAsync for the
    ''' collection and export. For an Email value of 'Y1' it also sends the grid contents through
    ''' SendPowerMail. The report name and the Export flag come from _reportSource's current row,
    ''' not from the parameters. Any path that gets past the printer check without an exception
    ''' advances _progressControl four times, in the same order.
    ''' </summary>
    Private Async Function LoadScheduledTaskAsync(ByVal strEmail As String, ByVal strEmailFormat As String, ByVal strToAddress As String, ByVal strFromAddress As String, ByVal strMailSubject As String, ByVal strMailBody As String, ByVal strSmtpServer As String, ByVal strIsZip As String) As Task

        Dim strDomainOrHostName As String = ""
        Dim strPrintername As String = ""

        ' When a printer is named, it must equal an installed printer's name exactly. If none
        ' matches, the method returns before any database or report work, so that row produces no
        ' report and the caller still writes its end times.
        If _printerName <> "" Then
            Dim bPrinterFound As Boolean = False
            For Each objPrinter As Object In PrinterSettings.InstalledPrinters
                If objPrinter = _printerName Then
                    strPrintername = objPrinter
                    bPrinterFound = True
                    Exit For
                End If
            Next
            If Not bPrinterFound Then
                Return
            End If
        End If

        With _dataHandler
            ' This is a late-bound call on GFrm, which is this form. It throws at run time if GFrm
            ' has no ReportGrid member, and it clears the grid's columns before a new report.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Reports"
            DataAccessHelper.ReportExportPath = .Gstr_ExportPath

            ' Refresh repaints the form right away, so the status text shows while the synchronous
            ' work that follows holds the message loop.
            txtStatus.Text = "Collecting report settings..."
            Refresh()

            Dim reports As Object = New NTFSAuditorManager.Reports
            reports.GObj_DataHandler = _dataHandler

            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "Task Name - " & _taskName, "Schedule", "Activate", Nothing)

            ' MSAccess runs check the base Reports database and then twelve numbered ones, X = 1
            ' to 12. SQL Server runs prepare one schedule database keyed by the table stamp and
            ' the task name.
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _dataHandler.CheckDb("Reports")
                For X As Integer = 1 To 12
                    _dataHandler.CheckDbWithCount("Reports", X)
                Next
            Else
                _dataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp, _taskName)
            End If

            'Determine whether a users or share list selection is required for the selected report
            Dim selectUsersList As Boolean = reports.IsUsersListSelectionRequired(_reportSource("Report Name").Value)
            ' Both checks use the row's Report Name value, the same value RunReportAsync later
            ' receives as ReportType.
            Dim selectShareList As Boolean = reports.IsSharesListSelectionRequired(_reportSource("Report Name").Value)

            ' The options and levels are saved before the lists and before RunReportAsync runs.
            ' Each list is saved only when its check returned True, but the progress bar advances
            ' after each check either way, which keeps the step count fixed.
            WriteReportLevelOptions()
            SaveReportLevels()
            'Fill the users or share list depending upon the selected report
            If selectUsersList Then
                SaveAccountsList()
            End If
            _progressControl.Increment()
            If selectShareList Then
                SaveSharedFolders()
            End If
            _progressControl.Increment()
            txtStatus.Text = "Collecting report..."
            Refresh()

            ' IIf evaluates both DbName and SingleSQLDbName whatever the back end is, and then
            ' returns the one the test chooses. The table name joins Gstr_TableTaskName with
            ' Gstr_TableTimeStamp, which Activate_Renamed sets only for SQL Server. The row's
            ' Export value is passed last and decides whether RunReportAsync exports files.
            Await RunReportAsync(_reportSource("Report Name").Value, _taskName, IIf(DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp, strEmail, strEmailFormat, strToAddress, strFromAddress, strMailSubject, strMailBody, strSmtpServer, strIsZip, _reportSource("Export").value)

            _progressControl.Increment()

            ' GStr_Tab is overwritten after the run with the report's display name, replacing the
            ' 'Reports-<type>' value that RunReportAsync set.
            .GStr_Tab = reports.GetReportName(_reportSource("Report Name").value)

            ' A 'Y1' value picks the domain, or failing that the host; the domain wins when both
            ' are set, and strDomainOrHostName stays empty when neither is. Only the email branch
            ' below uses the name, and it works the name out again itself.
            If _reportSource("Export").value = "Y1" Then
                If Not mGlob.ISEmpty(.GStr_Domain) Then
                    strDomainOrHostName = .GStr_Domain
                ElseIf Not mGlob.ISEmpty(.GStr_Host) Then
                    strDomainOrHostName = .GStr_Host
                End If
            End If

            ' Only the value 'Y1' sends mail here, while RunReportAsync mails only for 'Y', so
            ' each value goes through one mail path.
            If strEmail = "Y1" Then
                If Not mGlob.ISEmpty(.GStr_Domain) Then
                    strDomainOrHostName = .GStr_Domain
                ElseIf Not mGlob.ISEmpty(.GStr_Host) Then
                    strDomainOrHostName = .GStr_Host
                End If

                ' The grid's permission rows are copied into a DataTable, which goes to
                ' SendPowerMail together with the run folder, a fixed query on tblPermissions and
                ' a print file path inside the run folder.
                Dim dtPermission As New System.Data.DataTable
                SavePermissionDataInTableForReportViwer(ReportGrid, dtPermission)

                Dim IncludeXMLSummary As Boolean
                ' IncludeXMLSummary follows the Is Zip flag: 'Y' gives True and any other value
                ' gives False.
                If strIsZip = "Y" Then
                    IncludeXMLSummary = True
                Else
                    IncludeXMLSummary = False
                End If
                DataAccessHelper.SendPowerMail(.Gstr_ExportPath, strToAddress, strFromAddress, strSmtpServer, strMailSubject, strMailBody, .Gstr_ExportFormat, IncludeXMLSummary, strDomainOrHostName, .GStr_Tab, "SELECT * FROM [tblPermissions]", .Gstr_ExportPath & "\TempPermissionForPrint.ark", False, "", True, dtPermission)
            End If

            _progressControl.Increment()

            reports = Nothing
        End With

    End Function

    ''' <summary>
    ''' Collects one permission report and exports or mails it. It reads the stored report-level
    ''' options, may validate the share folders first (stopping early with a validation mail when
    ''' told to), prepares the share list and the report database, and runs Reports.CollectAsync. It
    ''' then takes one of four routes: Report219 on MSAccess, other types on MSAccess, Report219 on
    ''' SQL Server, or other types on SQL Server. Files are exported when strExport is 'Y' and mail
    ''' is sent when strEmail is 'Y'. The format 'SQL' bulk-loads rows into SQL Server instead of
    ''' writing files.
    ''' </summary>
    Public Async Function RunReportAsync(ByVal ReportType As String, ByVal strTaskName As String, ByVal strDbName As String, ByVal strTableName As String, ByVal strEmail As String, ByVal strEmailFormat As String, ByVal strToAddress As String, ByVal strFromAddress As String, ByVal strMailSubject As String, ByVal strMailBody As String, ByVal strSmtpServer As String, ByVal strIsZip As String, ByVal strExport As String) As Task

        Dim objReportHeaderInfo As Dictionary(Of String, String) = Nothing
        Dim objExporter As ScheduleExporter = Nothing
        Dim objReportsExportInfo As Object = Nothing
        Dim varSharedFolders As Object() = Nothing
        Dim bAllowUpdates As Boolean = False
        Dim IncludeMembership As Boolean = False
        Dim IncludeSID As Boolean = False
        Dim strValidateFolders As String = String.Empty
        Dim strStopOnError As String = String.Empty
        Dim bValidationError As Boolean = False
        Dim strExportFormat As String = String.Empty
        Dim ReportName As String = String.Empty
        Dim objMailer As Mailer = Nothing
        Dim bEvaluation As Boolean = False
        Dim strMailReportName As String = String.Empty
        Dim bZip As Boolean = False
        Dim bStopOnError As Boolean = False
        Dim strEmailFolder As String = String.Empty
        Dim strValidationSmtpServer As String = String.Empty
        Dim strValidationMailBody As String = String.Empty
        Dim strValidationMailSubject As String = String.Empty
        Dim strValidationFromAddress As String = String.Empty
        Dim strValidationToAddress As String = String.Empty
        Dim IncludeHeading As String = String.Empty
        Dim strIncludeError As String = String.Empty
        Dim strCustomFieldsList As String = String.Empty
        Dim strCustomFieldsList1 As String = String.Empty
        Dim strCustomFieldsList2 As String = String.Empty
        Dim ExcludeInheritance As Boolean = False
        Dim FilterString As String = String.Empty
        Dim IncludeMember As Boolean = False
        Dim arrCustomFields As New List(Of String)
        Dim arrCustomFields1 As New List(Of String)
        Dim arrCustomFields2 As New List(Of String)
        Dim strCustomFields As String = String.Empty
        Dim UnknownAccounts As Boolean = False
        Dim DisabledAccounts As Boolean = False
        Dim ExpiredAccounts As Boolean = False
        Dim Include_FilesOwner As Boolean = False
        Dim varEnumeratedSharedFoldersList As Object() = Nothing
        Dim bIncludeSummary As Boolean = True

        Dim reports As Object
        Dim sSQL_TblTaskInfo As String
        Dim X As Integer

        Try

            ' The option locals declared above keep their defaults unless this call sets them,
            ' because nothing else assigns them before they are read. The table name passed here
            ' is rebuilt from the handler rather than taken from strTableName.
            GetFolderPermBuiltinReportLevelOptions(strDbName, ReportType, bAllowUpdates, _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp, IncludeMembership, IncludeSID, strValidateFolders, strStopOnError, strValidationSmtpServer, strValidationMailBody, strValidationMailSubject, strValidationFromAddress, strValidationToAddress, IncludeHeading, strCustomFieldsList, strCustomFieldsList1, strCustomFieldsList2, strIncludeError, ExcludeInheritance, FilterString, strCustomFields, IncludeMember, UnknownAccounts, DisabledAccounts, ExpiredAccounts, Include_FilesOwner, strTaskName, bIncludeSummary)

            ' Each custom-field list is a '#@@#'-separated string with empty pieces dropped.
            ' 'Owner#@@#Size#@@#' becomes the two entries Owner and Size, and an empty list string
            ' leaves an empty list.
            If Not String.IsNullOrEmpty(strCustomFieldsList) Then
                arrCustomFields = strCustomFieldsList.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()
            End If
            If Not String.IsNullOrEmpty(strCustomFieldsList1) Then
                arrCustomFields1 = strCustomFieldsList1.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()
            End If
            If Not String.IsNullOrEmpty(strCustomFieldsList2) Then
                arrCustomFields2 = strCustomFieldsList2.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()
            End If

            ' Validation runs only for the exact value 'Y'. Its log is Validation Info.txt, opened
            ' in append mode, so each validated run adds a new block.
            If strValidateFolders = "Y" Then
                If strStopOnError = "Y" Then
                    bStopOnError = True
                Else
                    bStopOnError = False
                End If

                ValidatorInfo.OpenValidatorStream = New IO.StreamWriter(DataAccessHelper.ReportExportFolderPath("Validation Info.txt"), True)
                NTFSSecurityManagementSuiteCommon.mGlob.InitTaskLog(DataAccessHelper.ReportExportFolderPath("Validation Info.txt"), ValidatorInfo.OpenValidatorStream)
                ValidatorInfo.OpenValidatorStream.WriteLine("Task Name: " & _taskName)
                ValidatorInfo.OpenValidatorStream.WriteLine("Validation started at: " & DateTime.Now.ToLocalTime().ToString())
                ValidatorInfo.OpenValidatorStream.WriteLine()

                txtStatus.Text = "Validating share folder(s)..."
                ' bValidationError starts False and is read right after this call; it is this
                ' method's only signal that validation failed.
                RunPermissionsReport(ReportType, strTaskName, strDbName, strTableName, bValidationError)

                ' The validator stream is flushed and closed before the stop test, so the block is
                ' complete on disk before any validation mail is built.
                ValidatorInfo.OpenValidatorStream.WriteLine("Validation ended at: " & DateTime.Now.ToLocalTime().ToString())
                ValidatorInfo.OpenValidatorStream.Flush()
                ValidatorInfo.OpenValidatorStream.Close()

                ' Generation stops only when validation failed and Stop On Error was 'Y'; a
                ' failure with the flag off still lets the report run.
                If bValidationError AndAlso bStopOnError Then
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Report generation has been stopped, since validation of the input share folders resulted in error", "Schedule", "PrepareFolderPermissionreport")

                    ' The unit limit comes from the auditor module settings. 'Unlimited' becomes
                    ' -1; any other non-empty text goes through CLng, so '250' gives 250 and
                    ' non-numeric text throws to the catch; empty text gives 10. The same
                    ' conversion is repeated before every mailer or exporter below.
                    DataAccessHelper.strTotalUnits = mVariables.gstrAuditorModuleTotalUnits
                    DataAccessHelper.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName
                    If DataAccessHelper.strTotalUnits = "Unlimited" Then
                        DataAccessHelper.lngTotalUnits = -1
                    ElseIf Not mGlob.ISEmpty(DataAccessHelper.strTotalUnits) Then
                        DataAccessHelper.lngTotalUnits = CLng(DataAccessHelper.strTotalUnits)
                    Else
                        DataAccessHelper.lngTotalUnits = 10
                    End If

                    ' The validation mail uses the validation mail settings stored with the task,
                    ' not the report mail settings, and names Validation Info.txt in the run
                    ' folder. The Return leaves the Try, so Finally still releases the folder
                    ' lists.
                    Dim objValidationMailer As Mailer = New Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", "Validation Info.txt", _dataHandler.Gstr_ExportPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvaluation, CInt(DataAccessHelper.lngTotalUnits), strValidationSmtpServer, strValidationFromAddress)
                    objValidationMailer.SendMailInScheduleMode(strValidationToAddress, strValidationMailSubject, strValidationMailBody, "", False, "", 0, "", "", "", "", "", False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                    objValidationMailer = Nothing
                    Return
                End If

                txtStatus.Text = "Finishing share folder(s) validation..."
            End If

            ' When no share folder list can be prepared, the GoTo jumps to the Jump label at the
            ' end of the Try, skipping collection, export and mail; Finally still runs.
            If Not PrepareSharedFoldersList(ReportType, strTaskName, strDbName, varSharedFolders, strTableName) Then
                GoTo Jump
            End If

            ' The same back-end split as in LoadScheduledTaskAsync, except that MSAccess checks
            ' only the base Reports database here.
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _dataHandler.CheckDb("Reports")
            Else
                _dataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp, _taskName)
            End If

            ' The new Reports object carries this run's handler, the window handles of the two
            ' status boxes and ValidatorInfo. GStr_Tab is 'Reports-' plus the type, for example
            ' 'Reports-Report214'.
            reports = New NTFSAuditorManager.Reports
            reports.GObj_DataHandler = _dataHandler
            _dataHandler.GStr_Tab = "Reports-" & ReportType
            reports.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
            reports.PermissionsReportFolderNameWindowHandle = txtFolderName.Handle.ToInt32
            reports.ValidatorInfo = ValidatorInfo

            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            ' These eleven report types also get the status text boxes and the membership, SID,
            ' member and file-owner flags. For any other type those properties keep their Reports
            ' defaults, except IncludefilesOwner, which is set again below for every type.
            If ReportType = "Report214" Or ReportType = "Report215" Or ReportType = "Report224" Or ReportType = "Report225" Or ReportType = "Report211" Or ReportType = "Report212" Or ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report213" Or ReportType = "Report210" Or ReportType = "Report219" Then
                reports.ConnectionMGRObject = Nothing
                reports.PermissionReportFolderTexbox_PowerExport = txtStatus
                reports.PermissionReportFolderProcessingTexbox_PowerExport = txtFolderName
                reports.IncludeMembership = IncludeMembership
                reports.IncludeSID = IncludeSID
                reports.IncludeMember = IncludeMember
                reports.IncludefilesOwner = Include_FilesOwner
            End If

            ' XLS in any letter case is upgraded to XLSX, so 'xls' gives 'XLSX', and other formats
            ' are kept as stored. The SQL test below is case-sensitive, so only 'SQL' in capitals
            ' selects the SQL export.
            If Not String.Equals(_dataHandler.Gstr_ExportFormat, "XLS", StringComparison.InvariantCultureIgnoreCase) Then
                strExportFormat = _dataHandler.Gstr_ExportFormat
            Else
                strExportFormat = "XLSX"
            End If

            If strExportFormat = "SQL" Then
                reports.IsSQLExport = True
            Else
                reports.IsSQLExport = False
            End If

            Dim IncludeError As Boolean = False

            ' The Include Error flag is stored differently per back end: MSAccess rows hold 'True'
            ' and SQL Server rows hold '-1'. Any other text turns error details off.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                IncludeError = IIf(strIncludeError = "True", True, False)
            Else
                IncludeError = IIf(strIncludeError = "-1", True, False)
            End If

            reports.IncludeErrorDetails = IncludeError
            reports.ExcludeInheritance = ExcludeInheritance
            reports.FilterString = FilterString
            reports.CustomFields = strCustomFields
            reports.UnknownAccounts = UnknownAccounts
            reports.DisabledAccounts = DisabledAccounts
            reports.ExpiredAccounts = ExpiredAccounts
            reports.IncludefilesOwner = Include_FilesOwner

            ' After CollectAsync runs over the prepared share folders,
            ' varEnumeratedSharedFoldersList holds the folders Reports enumerated. Every query
            ' below is built per entry of that list, or per entry of a list read back with
            ' LoadFolderPaths.
            Await reports.CollectAsync(ReportType, 0, False, varSharedFolders, False, False)

            varEnumeratedSharedFoldersList = reports.varEnumeratedSharedFoldersList

            Dim strFormulaFilePath As String = String.Empty
            Dim strFormulaLeafFolder As String = String.Empty
            Dim strFormulaEndIndex As String = String.Empty
            Dim vecFormulaReportFilePath As List(Of String) = Nothing
            vecFormulaReportFilePath = New List(Of String)
            Dim vecFormulaReports As New List(Of String)
            Dim strFormulaStartIndex As String = String.Empty

            ' For Report219 the folder list is read back from the report table, and
            ' ReadFolderContacts yields a file path for each non-null folder. The non-empty paths
            ' are kept in folder order in vecFormulaReportFilePath, which the Report219 mail loops
            ' index by position.
            If ReportType = "Report219" Then
                LoadFolderPaths(vecFormulaReports, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName)

                For Each varFormula As String In vecFormulaReports
                    If varFormula IsNot Nothing Then
                        ReadFolderContacts(strFormulaFilePath, strFormulaLeafFolder, strFormulaEndIndex, varFormula, ReportType, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName, strFormulaStartIndex)

                        If Not String.IsNullOrEmpty(strFormulaFilePath) Then
                            vecFormulaReportFilePath.Add(strFormulaFilePath)
                        End If
                    End If
                Next
            End If

            Dim DBName As String
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBName = _dataHandler.DbName("Reports")
            Else
                DBName = _dataHandler.SingleSQLDbName("Reports")
            End If

            ' The display name comes from the current row of _reportSource, not from ReportType.
            ' It names the header, the exporters and the mail.
            ReportName = reports.GetReportName(_reportSource("Report Name").value)

            ' bEvaluation is True whenever the full-version flag is off, and it is passed to every
            ' mailer and exporter created below.
            If mGlob.GB_FullVersion Then
                bEvaluation = False
            Else
                bEvaluation = True
            End If

            ' The mailer is created only when strEmail is 'Y', and every mail call below sits
            ' under that same test.
            If strEmail = "Y" Then
                strMailReportName = ReportName

                If mGlob.GB_FullVersion Then
                    bEvaluation = False
                Else
                    bEvaluation = True
                End If

                If strIsZip = "Y" Then
                    bZip = True
                Else
                    bZip = False
                End If

                Cursor.Current = Cursors.WaitCursor
                ' In the mail report name, ':', '/' and '=' each become '-', so 'Owners: A/B=C'
                ' gives 'Owners- A-B-C'.
                strMailReportName = strMailReportName.Replace(":", "-")
                strMailReportName = strMailReportName.Replace("/", "-")
                strMailReportName = strMailReportName.Replace("=", "-")

                ' The mailer is given an Email subfolder of the run folder, which is created here
                ' if it is missing.
                strEmailFolder = _dataHandler.Gstr_ExportPath & "\Email"
                If Not IO.Directory.Exists(IO.Path.Combine(_dataHandler.Gstr_ExportPath, "Email")) Then
                    IO.Directory.CreateDirectory(IO.Path.Combine(_dataHandler.Gstr_ExportPath, "Email"))
                End If

                DataAccessHelper.strTotalUnits = mVariables.gstrAuditorModuleTotalUnits
                DataAccessHelper.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName
                If DataAccessHelper.strTotalUnits = "Unlimited" Then
                    DataAccessHelper.lngTotalUnits = -1
                ElseIf Not mGlob.ISEmpty(DataAccessHelper.strTotalUnits) Then
                    DataAccessHelper.lngTotalUnits = CLng(DataAccessHelper.strTotalUnits)
                Else
                    DataAccessHelper.lngTotalUnits = 10
                End If

                objMailer = New Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", strMailReportName, strEmailFolder, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvaluation, CInt(DataAccessHelper.lngTotalUnits), strSmtpServer, strFromAddress)
                objMailer.AddReportHeader("Report Name", strMailReportName)
            End If

            txtStatus.Text = "Exporting report..."
            Refresh()

            ' The header dictionary gets a Report Name entry only when the name is non-empty, and
            ' every exporter below receives the same dictionary.
            objReportHeaderInfo = New Dictionary(Of String, String)
            With objReportHeaderInfo
                If Not String.IsNullOrEmpty(ReportName) Then
                    .Add("Report Name", ReportName)
                End If
            End With

            ' Report219 exports and mails one result per folder read from the report table, named
            ' from report name, start index, end index and leaf folder. The other types put all
            ' enumerated folders into the output of one exporter.
            If ReportType = "Report219" Then
                Dim strExportFilePath As String = String.Empty
                Dim strExportLeafFolder As String = String.Empty
                Dim strExportEndIndex As String = String.Empty
                Dim lstExportFolders As New List(Of String)
                Dim strExportStartIndex As String = String.Empty

                If strExport = "Y" Or strEmail = "Y" Then
                    ' arrstr only supplies a count of comma-separated custom fields: 'A,B,C'
                    ' counts 3, and an empty string still counts 1, because splitting it yields
                    ' one empty element.
                    Dim arrstr() As String = strCustomFields.Split(CChar(","))

                    DataAccessHelper.strTotalUnits = mVariables.gstrAuditorModuleTotalUnits
                    DataAccessHelper.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName
                    If DataAccessHelper.strTotalUnits = "Unlimited" Then
                        DataAccessHelper.lngTotalUnits = -1
                    ElseIf Not mGlob.ISEmpty(DataAccessHelper.strTotalUnits) Then
                        DataAccessHelper.lngTotalUnits = CLng(DataAccessHelper.strTotalUnits)
                    Else
                        DataAccessHelper.lngTotalUnits = 10
                    End If

                    If strExport = "Y" Then
                        ' On MSAccess each folder gets its own exporter for non-SQL formats and,
                        ' after its files are written, its own EndCustomExportprocess. Report219
                        ' exports on SQL Server are handled in the block after this one.
                        LoadFolderPaths(lstExportFolders, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName)

                        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            For Each strFolder As String In lstExportFolders
                                If strFolder IsNot Nothing Then
                                    ReadFolderContacts(strExportFilePath, strExportLeafFolder, strExportEndIndex, strFolder, ReportType, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName, strExportStartIndex)

                                    If strExportFormat <> "SQL" Then
                                        objExporter = New ScheduleExporter("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", _dataHandler.Gstr_ExportPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvaluation, ReportName & " " & strExportStartIndex & " " & strExportEndIndex & " " & strExportLeafFolder, Now.ToString(), strExportFormat, objReportsExportInfo, objReportHeaderInfo, DataAccessHelper.lngTotalUnits, arrstr.Count(), NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType)
                                    End If

                                    ' The pattern expression evaluates to NTFSSABR*, the same
                                    ' pattern the non-Report219 loop uses. Each matching file in
                                    ' the export folder is exported with the current folder's
                                    ' query.
                                    For Each strRelFilePath As String In IO.Directory.GetFiles(DataAccessHelper.ReportExportFolderPath(""), "NTFSABR*".Replace("NTFSABR*", "NTFSSABR*"))
                                        sSQL_TblTaskInfo = ""
                                        reports.PutUNCFolderPathName(strFolder)

                                        ' Reports 222 to 225 use the query without its order
                                        ' clause followed by this form's Orderby(). All other
                                        ' types use reports.Query as built for the current UNC
                                        ' folder.
                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.Query
                                        Else
                                            sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                            sSQL_TblTaskInfo &= Orderby()
                                        End If

                                        If strExport = "Y" Then
                                            objExporter.ScheduleReportExportMDB(objReportsExportInfo, strRelFilePath, sSQL_TblTaskInfo, CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", bIncludeSummary)
                                        End If

                                        ' _lastDbName and _lastQuery are overwritten on every
                                        ' pass, so after the loops they hold the last query that
                                        ' ran.
                                        _lastDbName = DBName
                                        _lastQuery = sSQL_TblTaskInfo
                                    Next

                                    If strExport = "Y" Then
                                        objExporter.EndCustomExportprocess(objReportsExportInfo, "")
                                    End If
                                End If
                            Next
                        End If

                        ' Report219 mail on MSAccess sends one message per folder; on SQL Server
                        ' it is sent from the Report219 SQL block below.
                        If strEmail = "Y" AndAlso DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                            txtStatus.Text = "Emailing report..."
                            Refresh()

                            sSQL_TblTaskInfo = ""

                            If ReportType = "Report219" AndAlso Not IsNothing(vecFormulaReports) Then
                                For X = 0 To vecFormulaReports.Count - 1
                                    If Not mGlob.ISEmpty(Trim(vecFormulaReports(X))) Then
                                        reports.PutUNCFolderPathName(vecFormulaReports(X))

                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.QueryWithoutReportFilter
                                        Else
                                            sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                            sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                        End If

                                        If ReportType = "Report219" Then
                                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "1962018Query - " & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx")

                                            Dim objstrTableQuery1 As New List(Of String)
                                            objstrTableQuery1.Add(sSQL_TblTaskInfo)

                                            ' The file path for each mail is taken from
                                            ' vecFormulaReportFilePath at the same position X as
                                            ' the folder, and it is passed as the first argument,
                                            ' where the non-Report219 mail passes strToAddress.
                                            ' The single query is wrapped by MakeQueryForMultiple
                                            ' and is also passed as the list itself.
                                            Dim strFormulaReportPath As String = vecFormulaReportFilePath(X)

                                            objMailer.SendMailInScheduleModeUsingMDB(strFormulaReportPath, strMailSubject, strMailBody, strExportFormat, bZip, objMailer.MakeQueryForMultiple(objstrTableQuery1), DBName, "", CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", "", objstrTableQuery1, NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

            Else

                ' For other report types an exporter is created only when exporting in a non-SQL
                ' format. It is named by ReportName alone and is ended once, near the end of this
                ' method.
                If strExport = "Y" Then
                    Dim arrstr() As String = strCustomFields.Split(CChar(","))

                    DataAccessHelper.strTotalUnits = mVariables.gstrAuditorModuleTotalUnits
                    DataAccessHelper.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName
                    If DataAccessHelper.strTotalUnits = "Unlimited" Then
                        DataAccessHelper.lngTotalUnits = -1
                    ElseIf Not mGlob.ISEmpty(DataAccessHelper.strTotalUnits) Then
                        DataAccessHelper.lngTotalUnits = CLng(DataAccessHelper.strTotalUnits)
                    Else
                        DataAccessHelper.lngTotalUnits = 10
                    End If

                    If strExportFormat <> "SQL" Then
                        objExporter = New ScheduleExporter("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", _dataHandler.Gstr_ExportPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvaluation, ReportName, Now.ToString(), strExportFormat, objReportsExportInfo, objReportHeaderInfo, DataAccessHelper.lngTotalUnits, arrstr.Count(), NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType)
                    End If
                End If

                ' This increment and the one after the MSAccess block run on every non-Report219
                ' path, whatever the back end.
                _progressControl.Increment()

                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' On MSAccess every NTFSSABR file in the export folder is exported once per
                    ' enumerated folder, each pass with that folder's query; blank or
                    ' whitespace-only entries are skipped.
                    For Each strRelFilePath As String In IO.Directory.GetFiles(DataAccessHelper.ReportExportFolderPath(""), "NTFSSABR*")
                        sSQL_TblTaskInfo = ""

                        If Not IsNothing(varEnumeratedSharedFoldersList) Then
                            For X = 0 To UBound(varEnumeratedSharedFoldersList)
                                If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then
                                    reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                                    If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                        sSQL_TblTaskInfo = reports.Query
                                    Else
                                        sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                        sSQL_TblTaskInfo &= Orderby()
                                    End If

                                    If strExport = "Y" Then
                                        objExporter.ScheduleReportExportMDB(objReportsExportInfo, strRelFilePath, sSQL_TblTaskInfo, CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", bIncludeSummary)
                                    End If
                                End If
                            Next
                        End If

                        _lastDbName = DBName
                        _lastQuery = sSQL_TblTaskInfo
                    Next

                    ' The mail gathers one query per non-blank folder, each with its own order
                    ' clause. MakeQueryForMultiple combines the list into one argument, so a
                    ' single message is sent.
                    If strEmail = "Y" Then

                        txtStatus.Text = "Emailing report..."
                        Refresh()

                        Dim objstrTableQuery As List(Of String) = Nothing
                        objstrTableQuery = New List(Of String)
                        sSQL_TblTaskInfo = ""

                        If ReportType <> "Report219" Then
                            If Not IsNothing(varEnumeratedSharedFoldersList) Then
                                For X = 0 To UBound(varEnumeratedSharedFoldersList)
                                    If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then
                                        reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.Query
                                        Else
                                            sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                            sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                        End If
                                        objstrTableQuery.Add(sSQL_TblTaskInfo)
                                    End If
                                Next
                            End If

                            _lastDbName = DBName
                            _lastQuery = sSQL_TblTaskInfo

                            objMailer.SendMailInScheduleModeUsingMDB(strToAddress, strMailSubject, strMailBody, strExportFormat, bZip, objMailer.MakeQueryForMultiple(objstrTableQuery), DBName, "", CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", "", objstrTableQuery, NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                            objstrTableQuery = Nothing
                        End If
                    End If
                End If

                _progressControl.Increment()
            End If

            ' Report219 on SQL Server reads the folder list back with LoadFolderPaths, and each
            ' folder becomes its own SQL load, export file and mail.
            If ReportType = "Report219" Then
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If strExport = "Y" Or strEmail = "Y" Then
                        Dim strBackEndPath As String = String.Empty
                        Dim strLeafFolderName As String = String.Empty
                        Dim strEndIndex As String = String.Empty
                        Dim vecMailBodyQueryCustom As New List(Of String)
                        Dim strStartIndex As String = String.Empty

                        If strExport = "Y" Then
                            ' The new SQL exporter takes the unit limit computed above and the
                            ' module's unit display name.
                            _sqlExporter = New SQLExportInfo
                            _sqlExporter.lngTotalUnits = DataAccessHelper.lngTotalUnits
                            _sqlExporter.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName

                            Dim Sql_conn_Servercopy As SqlClient.SqlConnection = New SqlClient.SqlConnection
                            Dim objConnectionEvalCustom As SqlClient.SqlConnection = New SqlClient.SqlConnection

                            LoadFolderPaths(vecMailBodyQueryCustom, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName)

                            ' Only the SQL format bulk-loads here; the other formats write files
                            ' in the loop after this block.
                            If strExportFormat = "SQL" Then
                                For Each strMailBodyQueryCustom As String In vecMailBodyQueryCustom
                                    If strMailBodyQueryCustom IsNot Nothing Then

                                        ReadFolderContacts(strBackEndPath, strLeafFolderName, strEndIndex, strMailBodyQueryCustom, ReportType, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName, strStartIndex)

                                        ' Two connections are opened for each folder. Export
                                        ' happens only when the first is open, and both are
                                        ' terminated once the folder is done.
                                        Sql_conn_Servercopy = _sqlExporter.InitializeSQlConnection(ReportType, Nothing)
                                        objConnectionEvalCustom = _sqlExporter.InitializeSQlConnection(ReportType, Nothing)

                                        ' Because of the Finally, both connections are also
                                        ' terminated when the load throws; the exception then goes
                                        ' on to the outer catch, and the remaining folders are not
                                        ' processed.
                                        Try
                                        If Sql_conn_Servercopy.State = ConnectionState.Open Then

                                            ' Only non-blank folder names are loaded, and only
                                            ' when CollectAsync returned an enumerated list. If
                                            ' this test fails, the evaluation grid export below
                                            ' still runs, provided the first connection is open.
                                            If Not IsNothing(varEnumeratedSharedFoldersList) AndAlso Not mGlob.ISEmpty(Trim(strMailBodyQueryCustom)) Then
                                                reports.PutUNCFolderPathName(strMailBodyQueryCustom)

                                                If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                                    sSQL_TblTaskInfo = reports.Query
                                                Else
                                                    sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                                    sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                                End If

                                                Dim gstrTmp As New System.Text.StringBuilder
                                                ' The field mapping is built from 'Source Name,Task
                                                ' Run Time,' followed by reports.Fields; Fields
                                                ' 'Account,Rights' gives 'Source Name,Task Run
                                                ' Time,Account,Rights'.
                                                gstrTmp.Append("Source Name").Append(",").Append("Task Run Time").Append(",")
                                                gstrTmp.Append(reports.Fields)

                                                Dim FieldMappingCustom = _sqlExporter.GetFieldMapping(gstrTmp.ToString)

                                                txtStatus.Text = "Exporting to SQL..."

                                                ' The full version bulk-copies the query result
                                                ' straight into SQL Server under the per-folder name
                                                ' and SQLExportTimeStamp. Otherwise the grid is
                                                ' filled from the query, and
                                                ' ExportDataGridContentsToSQL below sends its
                                                ' contents.
                                                If mGlob.GB_FullVersion = True Then
                                                    _sqlExporter.ExportTOSQLUsingBulkCopy(ReportName & " " & strStartIndex & " " & strEndIndex & " " & strLeafFolderName, sSQL_TblTaskInfo, DataAccessHelper.SQLExportTimeStamp, _taskName, Sql_conn_Servercopy, objConnectionEvalCustom, FieldMappingCustom)
                                                Else
                                                    FillGridViewForEvalSQlExport(ReportGrid, sSQL_TblTaskInfo)
                                                End If
                                                Refresh()

                                            End If

                                            If Not mGlob.GB_FullVersion = True Then
                                                _sqlExporter.ExportDataGridContentsToSQL(ReportGrid, ReportName & " " & strStartIndex & " " & strEndIndex & " " & strLeafFolderName, DataAccessHelper.SQLExportTimeStamp, _taskName, Nothing)
                                            End If

                                        End If
                                        Finally
                                            _sqlExporter.TerminateSQlConnection(Sql_conn_Servercopy)
                                            _sqlExporter.TerminateSQlConnection(objConnectionEvalCustom)
                                        End Try
                                    End If
                                Next
                            End If

                            ' For non-SQL formats each folder gets its own exporter, named from
                            ' report name, indexes and leaf folder, and its own
                            ' EndCustomExportprocess. ReportType is Report219 here, so the query
                            ' is always QueryWithoutReportFilter followed by reports.OrderBy.
                            sSQL_TblTaskInfo = ""
                            If strExport = "Y" Then

                                Dim arrstr() As String = strCustomFields.Split(CChar(","))

                                For Each custom_str As String In vecMailBodyQueryCustom
                                    If custom_str IsNot Nothing Then
                                        ReadFolderContacts(strBackEndPath, strLeafFolderName, strEndIndex, custom_str, ReportType, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), strTableName, strStartIndex)

                                        If strExportFormat <> "SQL" Then
                                            objExporter = New ScheduleExporter("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", _dataHandler.Gstr_ExportPath, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvaluation, ReportName & " " & strStartIndex & " " & strEndIndex & " " & strLeafFolderName, Now.ToString(), strExportFormat, objReportsExportInfo, objReportHeaderInfo, DataAccessHelper.lngTotalUnits, arrstr.Count(), NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType)
                                        End If

                                        reports.PutUNCFolderPathName(custom_str)

                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.QueryWithoutReportFilter
                                            sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & reports.OrderBy
                                        End If

                                        txtStatus.Text = "Exporting report..."

                                        ' The query is logged before the export, so an export that
                                        ' fails still leaves its query in the log.
                                        DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "SQL - Export - Query -" & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx", Nothing)

                                        ' This overload runs the query against strDbName on the
                                        ' configured server with the stored credentials. The SQL
                                        ' format skips it, because those rows were bulk-loaded
                                        ' above.
                                        If strExportFormat <> "SQL" Then objExporter.ScheduleReportExportSQL(objReportsExportInfo, sSQL_TblTaskInfo, strDbName, ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", bIncludeSummary)

                                        If strExport = "Y" AndAlso strExportFormat <> "SQL" Then objExporter.EndCustomExportprocess(objReportsExportInfo, "")

                                        _lastDbName = DBName
                                        _lastQuery = sSQL_TblTaskInfo
                                    End If
                                Next

                            End If

                            ' One mail is sent per non-blank folder, each carrying that folder's
                            ' single query. Its file path is taken from vecFormulaReportFilePath
                            ' at the same position X.
                            sSQL_TblTaskInfo = ""
                            If strEmail = "Y" AndAlso Not IsNothing(vecMailBodyQueryCustom) Then
                                For X = 0 To vecMailBodyQueryCustom.Count - 1
                                    If Not mGlob.ISEmpty(Trim(vecMailBodyQueryCustom(X))) Then
                                        reports.PutUNCFolderPathName(vecMailBodyQueryCustom(X))

                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.QueryWithoutReportFilter
                                            sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & reports.OrderBy
                                        End If

                                        If strEmail = "Y" Then
                                            txtStatus.Text = "Emailing report..."
                                            Refresh()

                                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "1962018Query - " & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx")

                                            Dim objstrTableQuery As New List(Of String)
                                            objstrTableQuery.Add(sSQL_TblTaskInfo)

                                            Dim strFormulaReportPath As String = vecFormulaReportFilePath(X)

                                            objMailer.SendMailInScheduleMode(strFormulaReportPath, strMailSubject, strMailBody, strExportFormat, bZip, objMailer.MakeQueryForMultiple(objstrTableQuery), ADConnectionManager.CurrentAuthMode, DBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, "", CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", "", NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

            ElseIf DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                If strExport = "Y" Then
                    _sqlExporter = New SQLExportInfo
                    _sqlExporter.lngTotalUnits = DataAccessHelper.lngTotalUnits
                    _sqlExporter.strUnitDisplayName = mVariables.gstrAuditorModuleUnitDisplayName

                    Dim ConnectObject_Server As SqlClient.SqlConnection = New SqlClient.SqlConnection
                    Dim ConnectObject_ServerCopy As SqlClient.SqlConnection = New SqlClient.SqlConnection

                    ' Both connections are opened once for all folders. Nothing is loaded if the
                    ' first one did not open, and both are terminated afterwards either way.
                    If strExportFormat = "SQL" Then

                        ConnectObject_Server = _sqlExporter.InitializeSQlConnection(ReportType, Nothing)
                        ConnectObject_ServerCopy = _sqlExporter.InitializeSQlConnection(ReportType, Nothing)

                        If ConnectObject_Server.State = ConnectionState.Open Then
                            If Not IsNothing(varEnumeratedSharedFoldersList) Then
                                For X = 0 To UBound(varEnumeratedSharedFoldersList)
                                    If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then

                                        reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                                        If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                            sSQL_TblTaskInfo = reports.Query
                                        Else
                                            sSQL_TblTaskInfo = reports.QueryWithoutOrder
                                            sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                        End If

                                        Dim gstrTmp As New System.Text.StringBuilder
                                        gstrTmp.Append("Source Name").Append(",").Append("Task Run Time").Append(",")
                                        gstrTmp.Append(reports.Fields)

                                        Dim FieldMapping = _sqlExporter.GetFieldMapping(gstrTmp.ToString)

                                        txtStatus.Text = "Exporting to SQL..."

                                        If mGlob.GB_FullVersion = True Then
                                            _sqlExporter.ExportTOSQLUsingBulkCopy(ReportName, sSQL_TblTaskInfo, DataAccessHelper.SQLExportTimeStamp, _taskName, ConnectObject_Server, ConnectObject_ServerCopy, FieldMapping)
                                        Else
                                            FillGridViewForEvalSQlExport(ReportGrid, sSQL_TblTaskInfo)
                                        End If

                                        Refresh()

                                    End If
                                Next
                            End If

                            ' In the evaluation route the grid, filled per folder above, is
                            ' exported to SQL once, after the folder loop.
                            If Not mGlob.GB_FullVersion = True Then
                                _sqlExporter.ExportDataGridContentsToSQL(ReportGrid, ReportName, DataAccessHelper.SQLExportTimeStamp, _taskName, Nothing)
                            End If
                        End If

                        _sqlExporter.TerminateSQlConnection(ConnectObject_Server)
                        _sqlExporter.TerminateSQlConnection(ConnectObject_ServerCopy)
                    End If

                    ' The export query joins one part per non-blank folder with UNION ALL. With
                    ' more than two list entries, the parts are unordered and a single order
                    ' clause goes at the very end: three folders give 'Q1 UNION ALL Q2 UNION ALL
                    ' Q3 ORDER'. With one or two entries each part keeps its own order. Length
                    ' also counts blank entries, so three entries with one blank give two parts in
                    ' the trailing-order form.
                    sSQL_TblTaskInfo = ""
                    If Not IsNothing(varEnumeratedSharedFoldersList) Then
                        For X = 0 To UBound(varEnumeratedSharedFoldersList)
                            If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then
                                reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                                txtStatus.Text = "Exporting report..."

                                If Not String.IsNullOrWhiteSpace(sSQL_TblTaskInfo) Then
                                    sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & "UNION ALL" & Space(1)
                                End If

                                If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                    If varEnumeratedSharedFoldersList.Length > 2 Then
                                        sSQL_TblTaskInfo &= reports.QueryWithoutReportFilter
                                    Else
                                        sSQL_TblTaskInfo &= reports.Query
                                    End If
                                ElseIf varEnumeratedSharedFoldersList.Length > 2 Then
                                    sSQL_TblTaskInfo &= reports.QueryWithoutOrder
                                Else
                                    sSQL_TblTaskInfo &= reports.QueryWithoutOrder
                                    sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                End If

                                Refresh()
                            End If
                        Next

                        If varEnumeratedSharedFoldersList.Length > 2 Then
                            If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                sSQL_TblTaskInfo &= reports.OrderBy
                            Else
                                sSQL_TblTaskInfo &= Orderby()
                            End If
                        End If
                    End If

                    txtStatus.Text = "Exporting report..."

                    DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "SQL - Export - Query -" & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx", Nothing)

                    ' One export call covers all folders with the combined query, and
                    ' EndCustomExportprocess ends that exporter near the end of the method.
                    If strExportFormat <> "SQL" Then objExporter.ScheduleReportExportSQL(objReportsExportInfo, sSQL_TblTaskInfo, strDbName, ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", bIncludeSummary)

                    _lastDbName = DBName
                    _lastQuery = sSQL_TblTaskInfo
                End If

                ' The mail query is built the same way as the export query, then logged and stored
                ' as the last query, even when no mail is requested.
                Dim objstrTableQuery As List(Of String) = Nothing
                objstrTableQuery = New List(Of String)
                sSQL_TblTaskInfo = ""

                If ReportType <> "Report219" Then
                    If Not IsNothing(varEnumeratedSharedFoldersList) Then
                        For X = 0 To UBound(varEnumeratedSharedFoldersList)
                            If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then
                                reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                                If Not String.IsNullOrWhiteSpace(sSQL_TblTaskInfo) Then
                                    sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & "UNION ALL" & Space(1)
                                End If

                                If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                    If varEnumeratedSharedFoldersList.Length > 2 And Not (ReportType = "Report219") Then
                                        sSQL_TblTaskInfo &= reports.QueryWithoutReportFilter
                                    Else
                                        sSQL_TblTaskInfo &= reports.Query
                                    End If
                                ElseIf varEnumeratedSharedFoldersList.Length > 2 Then
                                    sSQL_TblTaskInfo &= reports.QueryWithoutOrder
                                Else
                                    sSQL_TblTaskInfo &= reports.QueryWithoutOrder
                                    sSQL_TblTaskInfo = sSQL_TblTaskInfo & Space(1) & Orderby()
                                End If
                            End If
                        Next

                        If varEnumeratedSharedFoldersList.Length > 2 Then
                            If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                sSQL_TblTaskInfo &= reports.OrderBy
                            Else
                                sSQL_TblTaskInfo &= Orderby()
                            End If
                        End If
                    End If

                    _lastDbName = DBName
                    _lastQuery = sSQL_TblTaskInfo

                    DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "SQL - E-Mail - Query -" & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx", Nothing)

                    objstrTableQuery.Add(sSQL_TblTaskInfo)

                    If strEmail = "Y" Then
                        txtStatus.Text = "Emailing report..."
                        Refresh()

                        objMailer.SendMailInScheduleMode(strToAddress, strMailSubject, strMailBody, strExportFormat, bZip, objMailer.MakeQueryForMultiple(objstrTableQuery), ADConnectionManager.CurrentAuthMode, DBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, "", CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", "", NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                        objstrTableQuery = Nothing
                    End If

                    objstrTableQuery = Nothing
                    _progressControl.Increment()
                End If

                sSQL_TblTaskInfo = ""
                If ReportType = "Report219" AndAlso Not IsNothing(varEnumeratedSharedFoldersList) Then
                    For X = 0 To UBound(varEnumeratedSharedFoldersList)
                        If Not mGlob.ISEmpty(Trim(varEnumeratedSharedFoldersList(X))) Then
                            reports.PutUNCFolderPathName(varEnumeratedSharedFoldersList(X))

                            If Not (ReportType = "Report222" Or ReportType = "Report223" Or ReportType = "Report224" Or ReportType = "Report225") Then
                                sSQL_TblTaskInfo = reports.QueryWithoutReportFilter
                            End If

                            If strEmail = "Y" Then
                                txtStatus.Text = "Emailing report..."
                                Refresh()

                                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "1962018Query - " & sSQL_TblTaskInfo, "Schedule", "PrepareFolderPermissionsReportEx")

                                Dim objstrTableQuery1 As New List(Of String)
                                objstrTableQuery1.Add(sSQL_TblTaskInfo)

                                Dim strFormulaReportPath As String = vecFormulaReportFilePath(X)

                                objMailer.SendMailInScheduleMode(strFormulaReportPath, strMailSubject, strMailBody, strExportFormat, bZip, objMailer.MakeQueryForMultiple(objstrTableQuery1), ADConnectionManager.CurrentAuthMode, DBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, "", CBool(IIf(IncludeHeading = "True", True, False)), Nothing, Nothing, arrCustomFields, arrCustomFields1, arrCustomFields2, False, Nothing, "", "", NTFSSecurityManagementSuiteCommon.mGlob.gstrLicenseType, bIncludeSummary)
                            End If
                        End If
                    Next
                End If

            End If

            ' The final status text depends only on whether mail was requested.
            If strEmail = "Y" Then
                txtStatus.Text = "Emailing report..."
                Refresh()
            Else
                txtStatus.Text = "Exporting report..."
                Refresh()
            End If

            ' Non-Report219 exports are ended here, after both back-end routes, while Report219
            ' exporters were ended per folder.
            If ReportType <> "Report219" AndAlso strExport = "Y" AndAlso strExportFormat <> "SQL" Then
                objExporter.EndCustomExportprocess(objReportsExportInfo, "")
            End If

            ' The Email folder resolved through ReportExportFolderPath is deleted with all its
            ' contents once export and mail are finished.
            If IO.Directory.Exists(DataAccessHelper.ReportExportFolderPath("Email")) Then
                IO.Directory.Delete(DataAccessHelper.ReportExportFolderPath("Email"), True)
            End If

            reports = Nothing
' Jump sits at the end of the Try, so the GoTo above leaves through the same Finally as a normal
' finish.
Jump:
        Catch ex As Exception
            ' Err.Description holds the caught exception's message here. Nothing is rethrown, so
            ' LoadScheduledTaskAsync carries on with its progress and mail steps after a failure.
            DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderPermissionsReportEx", Nothing)
        Finally
            ' The folder arrays, the Reports object and the export info are released on every
            ' exit, including the early Return and the GoTo.
            If Not IsNothing(varSharedFolders) Then
                varSharedFolders = Nothing
            End If

            If Not IsNothing(varEnumeratedSharedFoldersList) Then
                varEnumeratedSharedFoldersList = Nothing
            End If

            reports = Nothing
            objReportsExportInfo = Nothing
        End Try

    End Function

End Class
