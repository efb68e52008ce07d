' Exports each scheduled report row to files under a new timestamped folder. It builds that folder
' under the configured export path and task name, then reads each row of _reportSource. For every
' row it splits the report name into a category and a sub-report, sets shared fields on the data
' handler that later collectors read, writes a TaskInfo log, and calls CollectResource or
' ProcessDomainComputers depending on the stored host input option. After the loop it calls
' DropTaskSQLTables_test and deletes .ark files from the export folder.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' To Run a task ,which is scheduled for reporting process.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExportReports()

        ' Errors never stop the routine, so a failing statement leaves its variables unchanged and
        ' execution carries on to the next line, including inside the loop.
        On Error Resume Next

        Dim intReadHidden As Short
        Dim frmReport As Object, strReport As Object
        Dim computerOptions As mVariables.ScanProfileTypeEnum
        Dim ReportPath As String, strAlertID As String, strReportName As String
        Dim ReportName As String = String.Empty

        strAlertID = ""
        frmReport = Nothing
        strReport = Nothing
        Dim ReportTaskName As String
        Dim DHObj As NTFSAuditorManager.DataHandler = _dataHandler

        ' The task gets its own folder under the export root, for example root "D:\Out" and task
        ' "Weekly" give "D:\Out\Weekly".
        ReportPath = _reportSource("Export Path").value & "\" & _taskName

        ' Dir with the Directory attribute returns an empty string when the folder is absent; if
        ' it cannot be created, the method returns before exporting anything.
        If Len(Dir(ReportPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)) = 0 Then
            If Not DataAccessHelper.CreateFolder(ReportPath) Then
                Exit Sub
            End If
        End If

        ' Clears any error raised by the folder checks above.
        Err.Clear()

        ' Colons are not allowed in Windows folder names, so a time such as 14:05:09 becomes
        ' 14.05.09 in the subfolder name.
        DHObj.Gstr_ExportPath = ReportPath & "\" & Format(Today, "yyyy-MM-dd") & " " & Replace(TimeOfDay, ":", ".")
        ' The helper and the data handler get the same path so that every exporter writes into
        ' this run's folder.
        DataAccessHelper.ReportExportPath = DHObj.Gstr_ExportPath

        If Len(Dir(DHObj.Gstr_ExportPath, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Directory)) = 0 Then
            If Not DataAccessHelper.CreateFolder(DHObj.Gstr_ExportPath) Then
                Exit Sub
            End If
        End If

        While Not _reportSource.EOF

            strReportName = _reportSource("Report Name").Value
            ' The spaced form matters later, because in the general branch this text is passed to
            ' GetDisplayTabNameFromInternalTabName unchanged.
            If strReportName = "Domains-Shares" Then
                strReportName = "Domains - Shares"
            End If

            ' The name is split at its first hyphen and both parts are trimmed, so "Users and
            ' Groups - Effective" gives "Users and Groups" and "Effective".
            ReportName = Mid(strReportName, 1, InStr(strReportName, "-") - 1).Trim()
            ReportTaskName = Mid(strReportName, InStr(strReportName, "-") + 1).Trim()

            ' The table timestamp is only set for SQL Server back ends, and Domains reports get
            ' the STDDOMREP prefix in front of the date and time digits.
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportName = "Domains" Then
                    _dataHandler.Gstr_TableTimeStamp = "STDDOMREP" & Format(Today, "yyyyMMdd").Trim() & Format(TimeOfDay, "hhmmss")
                    DataAccessHelper.SQLExportTimeStamp = DateTime.Now.ToString()
                Else
                    _dataHandler.Gstr_TableTimeStamp = Format(Today, "yyyyMMdd").Trim() & Format(TimeOfDay, "hhmmss")
                    DataAccessHelper.SQLExportTimeStamp = DateTime.Now.ToString()
                End If
            End If

            ' Each report gets its own log, and it is opened in append mode, so writing into an
            ' existing TaskInfo file adds to it.
            ValidatorInfo = New ValidatorStreamInfo()
            With ValidatorInfo

                .OpenStream = New StreamWriter((DHObj.Gstr_ExportPath & "\" & "TaskInfo(" & _reportSource("Report Name").Value & ").txt"), True)
                mGlob.InitTaskLog((DHObj.Gstr_ExportPath & "\" & "TaskInfo(" & _reportSource("Report Name").Value & ").txt"), .OpenStream)
                .OpenStream.WriteLine("Task Name: " & _taskName)
                .OpenStream.WriteLine("Report Name: " & _reportSource("Report Name").Value)
                .TaskStartTime = DateTime.Now.ToLocalTime.ToString
                .OpenStream.WriteLine("Started at: " & .TaskStartTime)

            End With

            ' Both combined categories are reduced to one resource name, and the internal tab key
            ' is rebuilt as "<resource>-<sub-report>" before the display name is looked up. Here
            ' the file name is the raw report name and the tab is the display name; the else
            ' branch reverses this.
            If ReportName = "Users and Groups" Then
                _dataHandler.GStr_Resource = "Users"
                ReportName = "Users"
                strReportName = "Users-" & ReportTaskName
                strReportName = DataAccessHelper.GetDisplayTabNameFromInternalTabName(strReportName)

                DHObj.GStr_FileName = _reportSource("Report Name").Value
                DHObj.GStr_Tab = strReportName
            ElseIf ReportName = "Shares and Resources" Then
                _dataHandler.GStr_Resource = "Resources"
                ReportName = "Resources"
                strReportName = "Resources-" & ReportTaskName
                strReportName = DataAccessHelper.GetDisplayTabNameFromInternalTabName(strReportName)

                DHObj.GStr_FileName = _reportSource("Report Name").Value
                DHObj.GStr_Tab = strReportName
            Else
                _dataHandler.GStr_Resource = ReportName
                strReportName = DataAccessHelper.GetDisplayTabNameFromInternalTabName(strReportName)

                DHObj.GStr_FileName = strReportName
                DHObj.GStr_Tab = _reportSource("Report Name").Value
            End If
            ' The trailing backslash lets the .ark cleanup after the loop append a wildcard
            ' directly.
            DHObj.GStr_Path = (DHObj.Gstr_ExportPath & "\")

            DHObj.Gstr_ExportFormat = _reportSource("Export Format").value

            ' The stored option decides which collector runs: the Access info file is used for MS
            ' Access, otherwise the SQL database name is used.
            intReadHidden = DataAccessHelper.GetReportHostInputOption(IIf(DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess,
                                                          mGlob.CurrentPath("NTFSSAInfo.src", True), ADConnectionManager.GetSQLDBName()),
                                                          _reportSource("Report Name").value,
                                                          _taskName,
                                                          strAlertID,
                                                          computerOptions)

            ' Reads hosts from the network, passing this row's export, print, email and zip
            ' settings along with the database that matches the back end.
            If intReadHidden = mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                CollectResource(_taskName,
                                _reportSource("Report Name").value,
                                _reportSource("Export").value,
                                _reportSource("Export Format").value,
                                _reportSource("Print").value,
                                _printerName,
                                ReportName,
                                Nothing,
                                IIf(DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName(ReportName), _dataHandler.SingleSQLDbName(ReportName)),
                                _reportSource("Email").value,
                                _reportSource("Email Format").value,
                                _reportSource("To Address").value,
                                _reportSource("From Address").value,
                                _reportSource("Mail Subject").value,
                                _reportSource("Mail Body").value,
                                _reportSource("SMTP Server").value,
                                _reportSource("Is Zip").value)

            ElseIf intReadHidden = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then

                ' Reads hosts from a scan profile, and also passes the display tab name and the
                ' computer options from the lookup.
                ProcessDomainComputers(IIf(DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName(ReportName), _dataHandler.SingleSQLDbName(ReportName)),
                                       ReportName,
                                       _reportSource("Report Name").value,
                                       strReportName,
                                       intReadHidden,
                                       strAlertID,
                                       computerOptions,
                                       Nothing,
                                       _reportSource("Export").value,
                                       _reportSource("Export Format").value,
                                       _reportSource("Print").value,
                                       _printerName,
                                       _reportSource("Email").value,
                                       _reportSource("Email Format").value,
                                       _reportSource("To Address").value,
                                       _reportSource("From Address").value,
                                       _reportSource("Mail Subject").value,
                                       _reportSource("Mail Body").value,
                                       _reportSource("SMTP Server").value,
                                       _reportSource("Is Zip").value)

            End If

            ' The recordset is advanced before the log is finished, and the log is closed on every
            ' pass, so no stream stays open between rows.
            _reportSource.MoveNext()
            ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime.ToString
            ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime.ToString)
            ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed)

            ValidatorInfo.OpenStream.Flush()
            ValidatorInfo.OpenStream.Close()
        End While

        ' ReportName still holds the last row's category, or String.Empty if there were no rows.
        ' Kill raises an error when no .ark file matches, and On Error Resume Next swallows it.
        DropTaskSQLTables_test(_dataHandler.SingleSQLDbName(ReportName))
        Kill(DHObj.GStr_Path & "*.ark")
        DHObj = Nothing

    End Sub

End Class
