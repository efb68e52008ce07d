' Exports every report listed for a scheduled task into a new time-stamped folder under the
' configured export path. ExportReports2 walks _reportSource one row at a time. For each row it
' sets shared state on the data handler (file name, path and format) and on the connection
' manager, and opens a TaskInfo log for that report. It then hands off to ExportReport or
' ExecuteReportTask, depending on the host input option stored for the report. The folders are
' created and the report table is checked before the loop starts.
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits Form

#Region "Declarations"

#End Region

#Region "Regular Methods"
#End Region

    Private Sub ExportReports2()
        ' Because of On Error Resume Next, any failing step (folder creation, log open or export)
        ' is skipped and the loop carries on; no error reaches the caller.
        On Error Resume Next

#Region "Declaration"

        Dim intPrint As Short
        Dim lrprts As NTFSAuditorManager.Reports
        Dim Tmpstr_ExportPath As String
        Dim log As mVariables.ScanProfileTypeEnum
        Dim strEmailTO As String = ""
        Dim objDataHandler As NTFSAuditorManager.DataHandler = _dataHandler

#End Region

#Region "Create All the Reports from the task"

        ' Export Path is read from the first row only, so every report of the task goes into the
        ' same task folder.
        Tmpstr_ExportPath = _reportSource("Export Path").value & "\" & _taskName
        MkDir(Tmpstr_ExportPath)
        ' MkDir raises an error when the task folder already exists from an earlier run, and
        ' clearing Err discards that error.
        Err.Clear()

        'Create a child folder under the log folder 
        With objDataHandler
            ' Colons in the time are replaced with dots because Windows folder names cannot hold
            ' colons, so 14:05:09 becomes "14.05.09" after the date.
            .Gstr_ExportPath = Tmpstr_ExportPath & "\" & Format(Today, "yyyy-MM-dd") & " " & Replace(TimeOfDay, ":", ".")
            MkDir(.Gstr_ExportPath)
        End With

        ' DataAccessHelper is given the same run folder, so exports written through it land next
        ' to the TaskInfo logs.
        DataAccessHelper.ReportExportPath = objDataHandler.Gstr_ExportPath

        ' An MS Access back end checks its local database, while SQL checks the Reports table tied
        ' to the handler's table timestamp.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            objDataHandler.CheckDb("Reports")
        Else
            ' Check Table Existence
            objDataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp, "")
        End If

        Do While Not _reportSource.EOF
            lrprts = New NTFSAuditorManager.Reports()
            lrprts.GObj_DataHandler = _dataHandler

            ' Set the Back end database,
            ' This will be used by scheduled reports 
            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            ' Create validator info object
            ValidatorInfo = New NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo

            With objDataHandler
                ' The Reports instance is used only to turn the stored report name into the file
                ' name, and it is released right after.
                .GStr_FileName = lrprts.GetReportName(_reportSource("Report Name").value)
            End With

            lrprts = Nothing

            ' The writer opens in append mode, so rerunning a report with the same name adds to
            ' its existing TaskInfo file.
            ValidatorInfo.OpenStream = New IO.StreamWriter(objDataHandler.Gstr_ExportPath & "\" & "TaskInfo(" & objDataHandler.GStr_FileName & ")" & ".txt", True)
            Call NTFSSecurityManagementSuiteCommon.mGlob.InitTaskLog(objDataHandler.Gstr_ExportPath & "\" & "TaskInfo(" & objDataHandler.GStr_FileName & ")" & ".txt", ValidatorInfo.OpenStream)
            ValidatorInfo.OpenStream.WriteLine("Task Name: " & _taskName)
            ValidatorInfo.OpenStream.WriteLine("Report Name: " & objDataHandler.GStr_FileName)
            ValidatorInfo.TaskStartTime = DateTime.Now.ToLocalTime.ToString
            ValidatorInfo.OpenStream.WriteLine("Started at: " & ValidatorInfo.TaskStartTime.ToString)

            objDataHandler.GStr_Path = objDataHandler.Gstr_ExportPath & "\"
            objDataHandler.Gstr_ExportFormat = _reportSource("Export Format").value
            ' The printer is kept only when Print is "Y"; any other value clears it, so a previous
            ' row's printer is not reused.
            If _reportSource("Print").value = "Y" Then
                _printerName = _reportSource("Printer").value
            Else
                _printerName = ""
            End If
            ' The lookup runs against the Access info file or the SQL database, depending on the
            ' back end; strEmailTO and log go only to the scan-profile branch.
            intPrint = DataAccessHelper.GetReportHostInputOption(IIf((DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), _reportSource("Report Name").value, _taskName, strEmailTO, log)
            ' Any other option exports nothing for this row, but the row's start and end times are
            ' still logged.
            If intPrint = mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                Call ExportReport(_reportSource("Email").value, _reportSource("Email Format").value, _reportSource("To Address").value, _reportSource("From Address").value, _reportSource("Mail Subject").value, _reportSource("Mail Body").value, _reportSource("SMTP Server").value, _reportSource("Is Zip").value)
            ElseIf intPrint = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                Call ExecuteReportTask(_reportSource("Email").value, _reportSource("Email Format").value, _reportSource("To Address").value, _reportSource("From Address").value, _reportSource("Mail Subject").value, _reportSource("Mail Body").value, _reportSource("SMTP Server").value, _reportSource("Is Zip").value, strEmailTO, log, mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile)
            End If

            ' Removes the intermediate .ark files from the run folder before the next report
            ' starts.
            Kill(objDataHandler.GStr_Path & "*.ark")
            ' The cursor advances before the log is closed; the end time and elapsed time still
            ' belong to the report just exported.
            _reportSource.MoveNext()

            ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime.ToString
            ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime)
            ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed)
            ValidatorInfo.OpenStream.Flush()
            ValidatorInfo.OpenStream.Close()
        Loop

        ' After all rows are done, drops the task's SQL tables from the database named by
        ' SingleSQLDbName(".").
        DropTaskSQLTables_test(_dataHandler.SingleSQLDbName("."))
        objDataHandler = Nothing

#End Region
    End Sub
End Class
