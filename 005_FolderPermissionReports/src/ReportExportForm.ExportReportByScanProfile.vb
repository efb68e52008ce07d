' Runs one scheduled report task end to end. It checks the configured printer, then opens the
' reports store for the Access or SQL Server back end and clears this task's old tblReportConfig
' rows. If a schedule row exists, the scan profile's hosts or domains are written to
' tblReportConfig and gathered into serverList or domainList. CollectReport then runs once per
' criteria row, or once with no criteria, and the query it leaves behind fills the grid and can be
' exported and mailed. The form fields _reportRows, _pageIndex and _logFilePath carry counts and
' the grid header between these steps and the helper calls.
Imports System.Data.OleDb
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The sendMail, attachReport and Export flags are compared with "Y", so any other value,
    ''' including an empty string, turns that step off.
    ''' </summary>
    Private Sub ExecuteReportTask(ByVal sendMail As String, ByVal reportName As String, ByVal mailFrom As String, ByVal mailTo As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal smtpServer As String, ByVal attachReport As String, ByVal profileName As String, ByVal computerListOption As mVariables.ScanProfileTypeEnum, ByVal inputSource As mVariables.ReportHostInputOptionEnum)
        ' Errors are suppressed and execution resumes at the next statement, so a failed open,
        ' query or helper call does not stop the later steps.
        On Error Resume Next
        Dim criteriaRequired As Boolean
        Dim criteriaCount As Short
        Dim printerFound As Boolean
        Dim criteriaRst As Object
        Dim configConn As Object
        Dim gobj_Reports As Object
        Dim scheduleRst As Object
        Dim printerItem As Object
        Dim taskStatus As String
        Dim serverName As String
        Dim profileRst As Object
        Dim profileConn As Object
        Dim criteriaValue As String
        Dim selectedPrinter As String
        Dim exportServer As String
        Dim reportQuery As String
        Dim criteriaPrefix As String
        ' Starts empty and grows by ReDim Preserve, so CollectReport gets an empty array rather
        ' than Nothing when the profile adds no domains.
        Dim domainList As Object() = New Object() {}
        Dim criteriaList As Object()
        Dim serverList As Object() = New Object() {}
        serverName = ""
        scheduleRst = Nothing
        configConn = Nothing
        criteriaRst = Nothing
        selectedPrinter = ""
        reportQuery = ""
        profileConn = Nothing
        profileRst = Nothing
        Dim connOpened, rstOpened As Boolean
        Dim domainNames As List(Of String)
        ' Never set to True in this method, so every profile row takes the host or domain branch
        ' below.
        Dim bOneAndOnlyDomainExceeded As Boolean = False
        Dim strDomain, exportDbName As String
        Dim attach As Boolean
        Dim mailDbName As String
        ' A printer check happens only when a printer name is configured; an empty name skips it.
        If _printerName <> "" Then
            printerFound = False
            For Each printerItem In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ' Printer names are matched by plain string equality, so case and spacing must
                ' match the installed name exactly.
                If printerItem = _printerName Then
                    selectedPrinter = printerItem
                    printerFound = True
                    Exit For
                End If
            Next
            ' If the configured printer is not installed, the task ends here without collecting,
            ' exporting or mailing anything.
            If Not printerFound Then
                Exit Sub
            End If
        End If
        With _dataHandler
            ' Clears the grid's columns so FillDGrid can build them again from this report's
            ' header.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Reports"
            ' The Access and SQL back ends differ in how they are checked and opened; configConn
            ' then serves both for the tblReportConfig writes.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                .CheckDb(".")
                configConn = CreateObject("ADODB.Connection")
                configConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
            Else
                .CheckScheduleSQLDB(".", _dataHandler.Gstr_TableTimeStamp, "")
                OpenDBConnectionEx(configConn, _dataHandler.SingleSQLDbName("Reports"))
            End If
            ' Removes rows left by an earlier run of this task, so tblReportConfig holds only the
            ' targets added below.
            configConn.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where TaskName = " & Quotes(_taskName))
            CopyCriteria1()
            CopyCriteria2()
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                scheduleRst = CreateObject("ADODB.RecordSet")
                scheduleRst.CursorLocation = 3
                ' Finds the schedule row for this task and report; the task name is lowercased on
                ' both sides so the match ignores case.
                scheduleRst.Open("Select * from tblSchedules" & " Where lcase(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_reportSource("Report Name").value), _connection, 2, 3)
            Else
                OpenRecordsetEx_WithLocation(_connection, scheduleRst, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblSchedules] Where LOWER(TaskName)=" & _
                    Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_reportSource("Report Name").value), CursorLocationEnum.adUseClient)
            End If
            gobj_Reports = New NTFSAuditorManager.Reports()
            gobj_Reports.gobj_DataHandler = _dataHandler
            ' Copies the form's back-end and SQL login settings into the shared connection manager
            ' before the Reports object opens its own connections.
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = BackEndDatabase
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerName = SQLServerName
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserName = SQLServerUserName
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.CurrentAuthMode = CurrentAuthMode
            ' Profile targets are loaded only when a matching schedule row exists; otherwise the
            ' lists stay empty and collection still runs.
            If Not scheduleRst.EOF Then
                LblStatus.Text = "Collecting report settings..."
                Me.Refresh()
                .GStr_Tab = "Reports" & "-" & _reportSource("Report Name").value
                ' Both counters restart at zero: _reportRows counts hosts and _pageIndex counts
                ' domains as they are added below.
                _reportRows = 0
                _pageIndex = 0
                ' The database name matches the back end: a file-based name for Access, a single
                ' SQL database name otherwise.
                PrepareBuiltinReportData(IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, _dataHandler.DbName("Reports"), _dataHandler.SingleSQLDbName("Reports")), _reportSource("Report Name").value, inputSource, profileName, computerListOption)
                connOpened = False
                rstOpened = False
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    profileConn = CreateObject("ADODB.Connection")
                    profileRst = CreateObject("ADODB.Recordset")
                    connOpened = OpenConnection(profileConn, _dataHandler.DbName("Reports"))
                Else
                    connOpened = OpenDBConnectionEx(profileConn, _dataHandler.SingleSQLDbName("Reports"))
                End If
                ' If the connection or recordset fails to open, no targets are added and
                ' collection goes on with empty lists.
                If connOpened Then
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rstOpened = OpenRecordSet(profileRst, "SELECT * FROM [tblProfileComputerList] WHERE [Profile Name] = " & Quotes(profileName), profileConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer)
                    Else
                        rstOpened = OpenRecordsetEx(profileConn, profileRst, "SELECT * FROM [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & Quotes(profileName))
                    End If
                    If rstOpened Then
                        strDomain = String.Empty
                        domainNames = New List(Of String)
                        While Not profileRst.EOF
                            If Not bOneAndOnlyDomainExceeded Then
                                ' Domain-level reports get one entry per distinct domain; all
                                ' other reports get one entry per host row.
                                If Not Me.IsOnlyDomainReport(_reportSource("Report Name").value) Then
                                    _reportRows += 1
                                    ' Grows the array by one and keeps earlier entries; with three
                                    ' host rows it ends with indexes 0 to 2 and _reportRows = 3.
                                    ReDim Preserve serverList(_reportRows - 1)
                                    ' Host names are stored with a leading double backslash, in
                                    ' UNC form.
                                    serverList(_reportRows - 1) = "\\" & profileRst("Host Name").Value
                                    configConn.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(profileRst("Host Name").Value) & ")")
                                Else
                                    ' domainNames removes duplicates, so ten hosts in two domains
                                    ' give two domainList entries and _pageIndex = 2.
                                    If Not domainNames.Contains(profileRst("Domain Name").Value) Then
                                        domainNames.Add(profileRst("Domain Name").Value)
                                        _pageIndex += 1
                                        ReDim Preserve domainList(_pageIndex - 1)
                                        domainList(_pageIndex - 1) = profileRst("Domain Name").Value
                                        configConn.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(profileRst("Domain Name").Value) & ")")
                                    End If
                                End If
                            Else
                                Dim strModFolderPath As String = ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                                WriteToLogFile(strModFolderPath, 0, "This evaluation version of NTFS Security Auditor generates reports for a single domain only. " & _
                                   "This version generates reports only for the " & Quotes(strDomain) & " domain (based " & _
                                   "on the domain you had selected during the first run of the application", "Schedule", "CollectBuiltinReportDataForScanProfile", profileRst("Domain Name").Value)
                            End If
                            ' Advancing here, outside both branches, makes sure every profile row
                            ' is visited once.
                            profileRst.MoveNext()
                        End While
                        profileRst.Close()
                    End If
                    profileConn.Close()
                End If
            End If
            .GStr_Tab = "Reports" & "-" & _reportSource("Report Name").value
            LblStatus.Text = "Collecting report..."
            Me.Refresh()
            ' The Reports object decides whether this report needs per-criterion collection from
            ' tblCriteria2 or one collection over the profile targets.
            criteriaRequired = gobj_Reports.IsCriteriaRequiredToCollect(_reportSource("Report Name").value)
            If criteriaRequired Then
                criteriaCount = 0
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    criteriaRst = CreateObject("ADODB.Recordset")
                    criteriaRst.Open("Select Criteria2 from tblCriteria2 where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_reportSource("Report Name").value), _connection, 2, 3)
                Else
                    OpenRecordsetEx_WithLocation(_connection, criteriaRst, "Select Criteria2 from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblCriteria2] where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_reportSource("Report Name").value), CursorLocationEnum.adUseClient)
                End If
                Do While Not RecordsetAtEnd(criteriaRst)
                    criteriaList = New Object(0) {}
                    ' Criteria values begin with a two-character prefix; a ".." prefix keeps the
                    ' whole value.
                    criteriaPrefix = Strings.Left(criteriaRst("Criteria2").value, 2)
                    If criteriaPrefix = ".." Then
                        criteriaValue = criteriaRst("Criteria2").value
                    Else
                        ' Otherwise the prefix is joined to the text after the first backslash;
                        ' for "S:SRV01\Share\Data" this gives "S:Share\Data".
                        criteriaValue = criteriaPrefix & Mid(criteriaRst("Criteria2").value, InStr(criteriaRst("Criteria2").value, "\") + 1)
                    End If
                    criteriaList(0) = criteriaValue
                    ' The first character of the prefix chooses the target: "D" means a domain,
                    ' "S" a server, and any other value keeps the lists from earlier rows or the
                    ' profile.
                    If Strings.Left(criteriaPrefix, "1") = "D" Then
                        _pageIndex = 0
                        _reportRows = 0
                        ' Takes the text between the two-character prefix and the first backslash;
                        ' for "D:CORP\x" the backslash is at position 7, so Mid(value, 3, 4)
                        ' yields "CORP".
                        serverName = Mid(criteriaRst("Criteria2").value, 3, InStr(criteriaRst("Criteria2").value, "\") - 3)
                        serverName = GetDomainControllerName(serverName)
                        ' When a domain controller name comes back, the report targets that one
                        ' server; an empty or blank result falls back to the domain name itself.
                        If Len(Trim(serverName)) <> 0 Then
                            _reportRows = 1
                            _pageIndex = 0
                            ReDim serverList(0)
                            serverList(0) = "\\" & serverName
                            configConn.Execute("Insert into[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(serverName) & ")")
                        Else
                            _pageIndex = 1
                            _reportRows = 0
                            ReDim domainList(_pageIndex)
                            domainList(0) = _
                            Mid(criteriaRst("Criteria2").value, 3, InStr(criteriaRst("Criteria2").value, "\") - 3)
                            configConn.Execute("Insert into[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(domainList(0)) & ")")
                        End If
                    ElseIf Strings.Left(criteriaPrefix, "1") = "S" Then
                        _pageIndex = 0
                        _reportRows = 1
                        ReDim serverList(0)
                        serverList(0) = "\\" & Mid(criteriaRst("Criteria2").value, 3, InStr(criteriaRst("Criteria2").value, "\") - 3)
                        ' Drops the two leading backslashes, so "\\SRV01" becomes "SRV01" both for
                        ' tblReportConfig and for the export and mail steps.
                        serverName = Mid(serverList(0), 3)
                        configConn.Execute("Insert into[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(serverName) & ")")
                    End If
                    ' Runs once for each criteria row with a one-element criteriaList, using
                    ' whatever server or domain target was set for that row.
                    CollectReport(gobj_Reports, True, domainList, serverList, criteriaList)
                    criteriaRst.MoveNext()
                Loop
                criteriaRst.Close()
                criteriaRst = Nothing
            Else
                ' Without criteria, collection runs once over everything gathered from the scan
                ' profile.
                CollectReport(gobj_Reports, False, domainList, serverList, Nothing)
            End If
            ' configConn is closed only after the last tblReportConfig insert, since both the
            ' profile loop and the criteria loop write through it.
            configConn.Close()
            configConn = Nothing
            ' The progress bar advances once after collection and again after export and mail.
            _progressControl.Increment()
            LblStatus.Text = "Exporting report..."
            Me.Refresh()
            ' The grid and export query is built from the Reports object's base query plus its
            ' GROUP BY and ORDER BY text, with one space between query and grouping.
            reportQuery = gobj_Reports.QueryWithoutReportFilter + Space(1) & gobj_Reports.GroupBy & gobj_Reports.OrderBy
            ' The grid header is kept in _logFilePath and passed to SendPowerMail further down.
            _logFilePath = gobj_Reports.GetGridHeader
            FillDGrid(.GGrid, reportQuery, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), gobj_Reports.GetGridHeader, False, True)
            ' GStr_Tab is switched to the report's display name, which the export and mail steps
            ' then receive.
            .GStr_Tab = gobj_Reports.GetReportName(_reportSource("Report Name").value)
            If _reportSource("Export").value = "Y" Then
                ' serverName is filled only by "D" or "S" criteria; otherwise it stays empty and
                ' so does exportServer. A value such as "CORP\SRV01" gives "SRV01".
                If InStr(serverName, "\") = 0 Then
                    exportServer = serverName
                Else
                    exportServer = Mid(serverName, InStr(serverName, "\") + 1)
                End If
                exportDbName = String.Empty
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    exportDbName = .DbName(".")
                Else
                    exportDbName = .SingleSQLDbName(".")
                End If
                ' The export uses the same query as the grid, so the file matches what was just
                ' displayed.
                ExportReportInSchedule(.GStr_Tab, reportQuery, exportDbName, .Gstr_ExportPath, .Gstr_ExportFormat, exportServer, "")
            End If
            LblStatus.Text = "Emailing report..."
            ' Mailing is independent of exporting; attachReport only decides whether the report
            ' goes with the message.
            If sendMail = "Y" Then
                If InStr(serverName, "\") = 0 Then
                    exportServer = serverName
                Else
                    exportServer = Mid(serverName, InStr(serverName, "\") + 1)
                End If
                If attachReport = "Y" Then
                    attach = True
                Else
                    attach = False
                End If
                mailDbName = String.Empty
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mailDbName = .DbName(".")
                Else
                    mailDbName = .SingleSQLDbName(".")
                End If
                ' The target name, query and database name are resolved here exactly as for the
                ' export, so the mail describes the same report.
                SendPowerMail(.Gstr_ExportPath, mailFrom, mailTo, smtpServer,
                mailSubject, mailBody, .Gstr_ExportFormat, attach, exportServer, .GStr_Tab, reportQuery, mailDbName, True,
                _logFilePath, False, Nothing)
            End If
            _progressControl.Increment()
            Me.Refresh()
            taskStatus = ""
            gobj_Reports = Nothing
            ' The schedule recordset is closed last because its open state is not needed after the
            ' EOF check but it was opened inside this block.
            scheduleRst.Close()
            scheduleRst = Nothing
        End With
    End Sub

End Class
