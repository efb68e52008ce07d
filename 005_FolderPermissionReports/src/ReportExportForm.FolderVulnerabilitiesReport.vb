' Builds one scheduled folder-vulnerabilities report for a scan path. It loads the task's options,
' can validate the input shares first, and then collects permission data through a late-bound
' Reports object. The results are exported, emailed, or both. Control splits on BackEndDatabase
' into an MS Access branch and a SQL Server branch. Both walk the folder list returned by Collect,
' calling PutUNCFolderPathName for each folder before reading that folder's query properties.
' Shared form state includes txtStatus, txtFolderName, _dataHandler, ValidatorInfo,
' _progressControl, the unit-licence fields and _lastDbName/_lastQuery. Any runtime error is
' logged and execution resumes at Cleanup.
Imports System.IO
Imports System.Data.SqlClient
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every flag parameter is a string that the code compares only to "Y". Any other value,
    ''' including an empty string or a lowercase "y", means no. strTimeWait is passed through
    ''' unchanged to the validation and share-list helpers.
    ''' </summary>
    Private Sub PrepareFolderVulnerabilitiesReport( _
                    ByVal strScanPath As String, _
                    ByVal strPermissionsReportPath As String, _
                    ByVal strServer As String, _
                    ByVal strTimeWait As String, _
                    ByVal strIsEmailandExport As String, _
                    ByVal strUserName As String, _
                    ByVal strSubjectLine As String, _
                    ByVal strSenderMail As String, _
                    ByVal strReceiverMailID As String, _
                    ByVal strMailBody As String, _
                    ByVal strMailServer As String, _
                    ByVal strIsIncludeAsAttachment As String, _
                    ByVal strIsExportReport As String)

        ' Any runtime error below jumps to ErrHandler, which logs it and resumes at Cleanup.
        ' Cleanup then closes the validator stream and disposes both SQL connections, so those
        ' resources are released on failure too.
        On Error GoTo ErrHandler

        ' Declaring the Variables
        Dim Reportformat As Dictionary(Of String, String) = Nothing
        Dim Exporter As Pelvera.ReportServices.ScheduleExporter = Nothing
        Dim ExportA As Object = Nothing
        Dim varSharedFoldersList() As Object = Nothing
        Dim booOBJ As Boolean
        Dim Permreports As Object
        Dim EffectivePermission As Boolean = False
        Dim NormalPermission As Boolean = False
        Dim GrdExport As Boolean = False
        Dim strIsValidateShares As String = String.Empty
        Dim strIsMailOnValidationError As String = String.Empty
        Dim ExportFormat As String = String.Empty
        Dim strReportName As String = String.Empty
        Dim mailer As Pelvera.DirectoryServices.Mailer = Nothing
        Dim Full As Boolean = False
        Dim strZipCaption As String = String.Empty
        Dim ZipAttachment As Boolean = False
        Dim IncludeEffective As Boolean = False
        Dim strSMTPID As String = String.Empty
        Dim strValidationMailServer As String = String.Empty
        Dim strValidationMailBody As String = String.Empty
        Dim strValidationReceiverMailID As String = String.Empty
        Dim strValidationSenderMail As String = String.Empty
        Dim strValidationSubjectLine As String = String.Empty
        Dim strUnknownAccounts As String = String.Empty
        Dim StrLoc As String = String.Empty
        Dim strExcludeInactiveAccounts As String = String.Empty
        Dim strExcludeExpiredAccounts As String = String.Empty
        Dim strIncludeFilesOwner As String = String.Empty
        Dim blnExcludeInheritance As Boolean = False
        Dim newFilterString As String = String.Empty
        Dim Temp As Boolean = False
        Dim lstBlankFoldersList As List(Of String) = New List(Of String)
        Dim lstFoldersList As List(Of String) = New List(Of String)
        Dim eList As List(Of String) = New List(Of String)
        Dim strCustomeFld As String = String.Empty
        Dim blnUnknownAccounts As Boolean = False
        Dim blnDisabledAccounts As Boolean = False
        Dim blnExpiredAccounts As Boolean = False
        Dim blnIncludeFilesOwner As Boolean = False
        Dim EnumeratedSharedFoldersList() As Object = Nothing
        Dim sMDBName As String
        Dim varEnumeratedSharedFoldersList() As String
        Dim objConSrc As SqlConnection = Nothing
        Dim objConDest As SqlConnection = Nothing

        ' The locals passed here are the ones every later branch tests. They include the
        ' validation flags, the validation mail settings, the account and owner option strings,
        ' the filter, the custom fields and the error-detail setting. The call must come first,
        ' because they all start empty or False.
        GetFolderPermVulnerabilitiesReportLevelOptions(strServer, strScanPath, EffectivePermission, "Info", NormalPermission, GrdExport, _
                    strIsValidateShares, strIsMailOnValidationError, strValidationMailServer, strValidationMailBody, _
                    strValidationReceiverMailID, strValidationSenderMail, strValidationSubjectLine, strUnknownAccounts, _
                    strExcludeInactiveAccounts, strExcludeExpiredAccounts, strIncludeFilesOwner, StrLoc, blnExcludeInheritance, _
                    newFilterString, strCustomeFld, Temp, blnUnknownAccounts, blnDisabledAccounts, blnExpiredAccounts, _
                    blnIncludeFilesOwner, strPermissionsReportPath)


        ' The option strings hold items joined by "#@@#", and empty entries are dropped. For
        ' example, "a#@@#b#@@#" becomes the list {"a","b"}. If the option is empty, the list keeps
        ' its empty initial instance rather than Nothing, so later export calls always receive a
        ' list object.
        If Not String.IsNullOrEmpty(strExcludeInactiveAccounts) Then lstBlankFoldersList = strExcludeInactiveAccounts.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()
        If Not String.IsNullOrEmpty(strExcludeExpiredAccounts) Then lstFoldersList = strExcludeExpiredAccounts.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()

        If Not String.IsNullOrEmpty(strIncludeFilesOwner) Then eList = strIncludeFilesOwner.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).ToList()

        ' Validation runs only when the task's validate-shares option is "Y". IncludeEffective is
        ' reused here to mean "mail the validation log if validation fails".
        If strIsValidateShares = "Y" Then

            If strIsMailOnValidationError = "Y" Then
                IncludeEffective = True
            Else
                IncludeEffective = False
            End If

            ' Open the validator stream
            ValidatorInfo.OpenValidatorStream = New StreamWriter(ReportExportFolderPath("Validation Info.txt"), True)
            mGlob.InitTaskLog(ReportExportFolderPath("Validation Info.txt"), ValidatorInfo.OpenValidatorStream)

            ValidatorInfo.OpenValidatorStream.WriteLine("Task Name: " & _taskName)
            ValidatorInfo.OpenValidatorStream.WriteLine("Validation started at: " & DateTime.Now.ToLocalTime.ToString())
            ValidatorInfo.OpenValidatorStream.WriteLine()

            txtStatus.Text = "Validating share folder(s)..."

            Dim IsValidationFailed As Boolean = False
            ' IsValidationFailed is passed in False and read afterwards, so this call is what
            ' reports a failed share validation back to this method.
            RunVulnerabilitiesReport(strScanPath, strPermissionsReportPath, strServer, strTimeWait, IsValidationFailed)


            ' The stream is flushed and closed before the failure check. This makes sure the mail
            ' below attaches a complete file, and it lets the early Exit Sub skip Cleanup safely.
            ValidatorInfo.OpenValidatorStream.WriteLine("Validation ended at: " & DateTime.Now.ToLocalTime.ToString())
            ValidatorInfo.OpenValidatorStream.Flush()
            ValidatorInfo.OpenValidatorStream.Close()

            ' A validation failure stops the report only when mailing on validation error is
            ' enabled. Otherwise the failure is just recorded in the log and report generation
            ' continues.
            If IsValidationFailed Then
                If IncludeEffective Then
                    ' With no pending runtime error, Err.Number is 0 here, so the entry is logged
                    ' with a zero error number.
                    mGlob.WriteToLog(Err.Number, "Report generation has been stopped, since validation of the input share folders resulted in error", "Schedule", "PrepareFolderPermissionreport")

                    strTotalUnits = gstrAuditorModuleTotalUnits
                    strUnitDisplayName = gstrAuditorModuleUnitDisplayName

                    ' Unit licensing maps the text value to a number. "Unlimited" becomes -1, an
                    ' empty value becomes 10, and anything else is converted with CLng, so "25"
                    ' becomes 25. A non-numeric value makes CLng raise an error, which sends
                    ' execution to ErrHandler.
                    If strTotalUnits = "Unlimited" Then
                        lngTotalUnits = -1
                    Else
                        lngTotalUnits = If(ISEmpty(strTotalUnits), 10, CLng(strTotalUnits))
                    End If

                    ' The mailer uses the validation-specific server and sender settings, not the
                    ' report mail settings. It attaches "Validation Info.txt" from the export
                    ' path.
                    Dim objMailer As New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", "Validation Info.txt", _dataHandler.Gstr_ExportPath, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Full, CInt(lngTotalUnits), strValidationMailServer, strValidationSenderMail)
                    objMailer.SendMailInScheduleMode(strValidationSubjectLine, strValidationReceiverMailID, strValidationMailBody, "", False, "", 0, "", "", "", "", "", False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", mGlob.gstrLicenseType, True)
                    objMailer = Nothing

                    ' Exit Sub leaves before any report work. No SQL connections exist yet, and
                    ' the validator stream is already closed, so nothing is left open.
                    Exit Sub
                End If
            End If

            txtStatus.Text = "Finishing share folder(s) validation..."
        End If

        ' All collection, export and mail work depends on PrepareSharedFoldersList returning True
        ' and filling varSharedFoldersList. If it returns anything else, control falls straight to
        ' Cleanup.
        If PrepareSharedFoldersList(strScanPath, strPermissionsReportPath, strServer, varSharedFoldersList, strTimeWait) = True Then
            ' The working database for "Vulnerabilities" is checked before collection, in the form
            ' that matches the backend. The SQL variant is keyed by the table timestamp and the
            ' task name.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _dataHandler.CheckDb("Vulnerabilities")
            Else
                _dataHandler.CheckScheduleSQLDB("Vulnerabilities", _dataHandler.Gstr_TableTimeStamp, _taskName)
            End If
            ' Permreports is declared As Object, so every member used on it is resolved at run
            ' time. A misspelt member fails only when execution reaches that line and then goes to
            ' ErrHandler.
            Permreports = New Reports
            Permreports.GObj_DataHandler = _dataHandler
            _dataHandler.GStr_Tab = "Reports-" & strScanPath
            ' The status and folder-name text boxes are passed both as Int32 window handles and as
            ' control references. This lets the collector update them while it runs.
            Permreports.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32()
            Permreports.PermissionsReportFolderNameWindowHandle = txtFolderName.Handle.ToInt32()
            Permreports.ValidatorInfo = ValidatorInfo
            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode
            Permreports.ConnectionMGRObject = Nothing
            Permreports.PermissionReportFolderTexbox_PowerExport = txtStatus
            Permreports.PermissionReportFolderProcessingTexbox_PowerExport = txtFolderName

            'Do not modify this - it is as required(STARTS)
            If Not String.Equals(_dataHandler.Gstr_ExportFormat, "XLS", StringComparison.InvariantCultureIgnoreCase) Then
                ExportFormat = _dataHandler.Gstr_ExportFormat
            Else
                ExportFormat = "XLSX"
            End If

            If ExportFormat = "SQL" Then
                Permreports.IsSQLExport = True
            Else
                Permreports.IsSQLExport = False
            End If
            'Do not modify this - it is as required(ENDS)

            Dim isIncludeErrorDetails As Boolean = False
            ' The error-details option is stored differently per backend. Under MS Access only the
            ' text "True" enables it, and under SQL Server only "-1" does. Any other value leaves
            ' it disabled.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                isIncludeErrorDetails = IIf(StrLoc = "True", True, False)
            Else
                isIncludeErrorDetails = IIf(StrLoc = "-1", True, False)
            End If
            Permreports.IncludeErrorDetails = isIncludeErrorDetails

            Permreports.ExcludeInheritance = blnExcludeInheritance
            Permreports.FilterString = newFilterString
            Permreports.CustomFields = strCustomeFld
            Permreports.UnknownAccounts = blnUnknownAccounts
            Permreports.DisabledAccounts = blnDisabledAccounts
            Permreports.ExpiredAccounts = blnExpiredAccounts
            Permreports.IncludefilesOwner = blnIncludeFilesOwner

            ' Collect gathers permission data for the prepared shared-folder list. It then exposes
            ' the folders it enumerated through varEnumeratedSharedFoldersList, which the export
            ' and mail loops below iterate.
            Permreports.Collect(strScanPath, 0, False, Nothing, Nothing, Nothing, varSharedFoldersList, Nothing, Nothing, False, Nothing)

            EnumeratedSharedFoldersList = Permreports.varEnumeratedSharedFoldersList

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' sMDBName names the database that the mail calls read from and that is recorded
                ' in _lastDbName. It is an Access file name or a SQL database name depending on
                ' the backend.
                sMDBName = _dataHandler.DbName("Vulnerabilities")
            Else
                sMDBName = _dataHandler.SingleSQLDbName("Vulnerabilities")
            End If

            strReportName = Permreports.GetReportName(_reportSource("Report Name").value)

            ' Full is True only when GB_FullVersion is False. The same value is passed to the
            ' mailer and exporter constructors.
            If GB_FullVersion Then
                Full = False
            Else
                Full = True
            End If

            ' The mailer is created only when email-and-export is "Y". The MS Access and SQL
            ' Server mail calls further down run only under that same flag, so the mailer is never
            ' used while it is still Nothing.
            If strIsEmailandExport = "Y" Then
                strZipCaption = strReportName

                If GB_FullVersion Then
                    Full = False
                Else
                    Full = True
                End If

                If strIsIncludeAsAttachment = "Y" Then
                    ZipAttachment = True
                Else
                    ZipAttachment = False
                End If

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                'Replacing the Invalid Charactor
                strZipCaption = strZipCaption.Replace(":", "-")
                strZipCaption = strZipCaption.Replace("/", "-")
                strZipCaption = strZipCaption.Replace("=", "-")

                ' Mail attachments are staged in an Email subfolder of the export path. The folder
                ' is created here when missing.
                strSMTPID = _dataHandler.Gstr_ExportPath & "\Email"
                If Not Directory.Exists(Path.Combine(_dataHandler.Gstr_ExportPath, "Email")) Then
                    Directory.CreateDirectory(Path.Combine(_dataHandler.Gstr_ExportPath, "Email"))
                End If

                strTotalUnits = gstrAuditorModuleTotalUnits
                strUnitDisplayName = gstrAuditorModuleUnitDisplayName
                If strTotalUnits = "Unlimited" Then
                    lngTotalUnits = -1
                Else
                    lngTotalUnits = If(ISEmpty(strTotalUnits), 10, CLng(strTotalUnits))
                End If

                mailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", strZipCaption, strSMTPID, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Full, CInt(lngTotalUnits), strMailServer, strSenderMail)

                mailer.AddReportHeader("Report Name", strZipCaption)

            End If

            txtStatus.Text = "Exporting report..."

            Me.Refresh()

            Reportformat = New Dictionary(Of String, String)

            ' The report-format dictionary gets its "Report Name" entry only when the name is
            ' non-empty. Otherwise it is passed to the exporter with no entries.
            With Reportformat
                If Not String.IsNullOrEmpty(strReportName) Then
                    .Add("Report Name", strReportName)
                End If
            End With

            If strIsExportReport = "Y" Then
                ' The comma-split custom field list supplies the column count given to the
                ' exporter. "A,B,C" gives 3, and an empty string still gives 1, because Split
                ' returns one empty element.
                varEnumeratedSharedFoldersList = strCustomeFld.Split(","c)

                strTotalUnits = gstrAuditorModuleTotalUnits
                strUnitDisplayName = gstrAuditorModuleUnitDisplayName

                If strTotalUnits = "Unlimited" Then
                    lngTotalUnits = -1
                Else
                    lngTotalUnits = If(ISEmpty(strTotalUnits), 10, CLng(strTotalUnits))
                End If


                ' No ScheduleExporter is created for the SQL format, because SQL export goes
                ' through _sqlExporter instead. The SQL Server branch and the final
                ' EndCustomExportprocess check for Nothing before using it.
                If ExportFormat <> "SQL" Then
                    Exporter = New Pelvera.ReportServices.ScheduleExporter("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", _dataHandler.Gstr_ExportPath,
                                            mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Full,
                                            strReportName, Now.ToString(), ExportFormat, ExportA, Reportformat, lngTotalUnits, varEnumeratedSharedFoldersList.Count(), mGlob.gstrLicenseType)
                End If
            End If

            ' The progress control advances once after preparation, once after the MS Access
            ' stage, and once more inside the SQL Server branch.
            _progressControl.Increment()
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Dim ExcelFName As String
                ' For each export file in the export folder matching "NTFSASV*", every non-blank
                ' enumerated folder is selected in turn. Its Query is then exported into that
                ' file, so each file receives one export call per folder.
                For Each FileName As String In Directory.GetFiles(ReportExportFolderPath(""), "NTFSSASV*")

                    ExcelFName = FileName

                    Dim Query As String = ""

                    If Not IsNothing(EnumeratedSharedFoldersList) Then
                        For i As Int32 = 0 To UBound(EnumeratedSharedFoldersList)
                            booOBJ = (i = 0)
                            If ISEmpty(Trim(EnumeratedSharedFoldersList(i))) = False Then
                                Permreports.PutUNCFolderPathName(EnumeratedSharedFoldersList(i))

                                Query = Permreports.Query
                                If strIsExportReport = "Y" Then
                                    Exporter.ScheduleReportExportMDB(ExportA, ExcelFName, Query, IIf(strUnknownAccounts = "True", True, False), Nothing, Nothing, lstBlankFoldersList, lstFoldersList, eList, False, Nothing, "", True)
                                End If
                            End If
                        Next i
                    End If
                    ' _lastDbName and _lastQuery keep only the query of the last non-blank folder.
                    ' If the folder list is Nothing or all blank, _lastQuery is "".
                    _lastDbName = sMDBName
                    _lastQuery = Query
                Next FileName

                ' The per-folder queries are collected separately rather than exported one by one.
                ' MakeQueryForMultiple combines them, so a single mail reads every folder from the
                ' Access database.
                If strIsEmailandExport = "Y" Then

                    txtStatus.Text = "Emailing report..."
                    Me.Refresh()

                    Dim oList As List(Of String) = Nothing
                    oList = New List(Of String)

                    Dim Query As String = ""

                    If Not IsNothing(EnumeratedSharedFoldersList) Then
                        For i As Int32 = 0 To UBound(EnumeratedSharedFoldersList)
                            booOBJ = (i = 0)
                            If ISEmpty(Trim(EnumeratedSharedFoldersList(i))) = False Then
                                Permreports.PutUNCFolderPathName(EnumeratedSharedFoldersList(i))

                                Query = Permreports.Query
                                oList.Add(Query)
                            End If
                        Next i
                    End If
                    _lastDbName = sMDBName
                    _lastQuery = Query
                    mailer.SendMailInScheduleModeUsingMDB(strSubjectLine, strReceiverMailID, strMailBody, ExportFormat, ZipAttachment, mailer.MakeQueryForMultiple(oList), sMDBName, "", IIf(strUnknownAccounts = "True", True, False), Nothing, Nothing, lstBlankFoldersList, lstFoldersList, eList, False, Nothing, "", "", oList, mGlob.gstrLicenseType, True)
                    oList = Nothing
                End If
            End If
            _progressControl.Increment()

            ' The SQL Server branch runs two passes over the folder list. The first exports each
            ' folder, and the second builds one combined query for the exporter and the mail.
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Dim strSQLCom As String
                If strIsExportReport = "Y" Then
                    _sqlExporter = New SQLExportInfo
                    _sqlExporter.lngTotalUnits = lngTotalUnits
                    _sqlExporter.strUnitDisplayName = gstrAuditorModuleUnitDisplayName

                    objConSrc = New SqlConnection
                    objConDest = New SqlConnection

                    ' Two separate connections are opened from the same settings, one to read the
                    ' report rows and one to write them. Both go to the bulk copy.
                    If ExportFormat = "SQL" Then

                        objConSrc = _sqlExporter.InitializeSQlConnection(strScanPath, Nothing)
                        objConDest = _sqlExporter.InitializeSQlConnection(strScanPath, Nothing)

                        ' The per-folder SQL export runs only when the source connection opened.
                        ' Otherwise both connections are left for Cleanup to dispose.
                        If objConSrc.State = ConnectionState.Open Then
                            If Not IsNothing(EnumeratedSharedFoldersList) Then
                                For i As Int32 = 0 To UBound(EnumeratedSharedFoldersList)
                                    booOBJ = (i = 0)
                                    If ISEmpty(Trim(EnumeratedSharedFoldersList(i))) = False Then
                                        Permreports.PutUNCFolderPathName(EnumeratedSharedFoldersList(i))

                                        strSQLCom = Permreports.Query

                                        Dim queryToGetFieldMapping As New Text.StringBuilder
                                        ' The field-mapping request always starts with "Source
                                        ' Name" and "Task Run Time", followed by the report's own
                                        ' field list. For example, with Fields "Path,Account" the
                                        ' request is "Source Name,Task Run Time,Path,Account".
                                        queryToGetFieldMapping.Append("Source Name").Append(",").Append("Task Run Time").Append(",")
                                        queryToGetFieldMapping.Append(Permreports.Fields)

                                        Dim FieldMapping() As String = _sqlExporter.GetFieldMapping(queryToGetFieldMapping.ToString)

                                        txtStatus.Text = "Exporting to SQL..."


                                        ' The full version bulk-copies each folder's rows straight
                                        ' into SQL. The other version fills ReportGrid per folder
                                        ' and exports the whole grid once after the loop.
                                        If GB_FullVersion Then
                                            _sqlExporter.ExportTOSQLUsingBulkCopy(strReportName, strSQLCom, SQLExportTimeStamp, _taskName, objConSrc, objConDest, FieldMapping)
                                        Else
                                            FillGridViewForEvalSQlExport(ReportGrid, strSQLCom)
                                        End If

                                        Me.Refresh()
                                    End If
                                Next i
                            End If

                            If GB_FullVersion = False Then _sqlExporter.ExportDataGridContentsToSQL(ReportGrid, strReportName, SQLExportTimeStamp, _taskName, Nothing)
                            _sqlExporter.TerminateSQlConnection(objConSrc)
                            _sqlExporter.TerminateSQlConnection(objConDest)
                        End If
                    End If
                    ' The folders' unfiltered queries are chained with UNION ALL, so duplicate
                    ' rows are kept. GROUP BY and ORDER BY are appended once at the end. Two
                    ' folders give "qA UNION ALL qB" followed by the group and order clauses.
                    Dim Query As String = ""

                    If Not IsNothing(EnumeratedSharedFoldersList) Then
                        For i As Int32 = 0 To UBound(EnumeratedSharedFoldersList)
                            booOBJ = (i = 0)
                            If ISEmpty(Trim(EnumeratedSharedFoldersList(i))) = False Then
                                Permreports.PutUNCFolderPathName(EnumeratedSharedFoldersList(i))
                                txtStatus.Text = "Exporting report..."
                                If Not String.IsNullOrWhiteSpace(Query) Then
                                    Query &= Space(1) & "UNION ALL" & Space(1)
                                End If
                                Query &= Permreports.QueryWithoutReportFilter

                                Me.Refresh()
                            End If
                        Next i
                    End If

                    txtStatus.Text = "Exporting report..."

                    ' GroupBy and OrderBy are read after the last PutUNCFolderPathName, so they
                    ' reflect the last folder selected. If no folder was non-blank, the query
                    ' consists only of these clauses.
                    Query &= Space(1) & Permreports.GroupBy & Permreports.OrderBy

                    ' The combined export query is written to the log before it runs, so the exact
                    ' SQL can be checked after a scheduled run.
                    WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "SQL - Export - Query -" & Query, "Schedule", "PrepareFolderVulnerabilitiesReport", Nothing)

                    ' The exporter exists only for non-SQL formats. With the SQL format this call
                    ' is skipped, and the data was already exported through _sqlExporter above.
                    If Not IsNothing(Exporter) Then Exporter.ScheduleReportExportSQL(ExportA, Query, strServer, ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, IIf(strUnknownAccounts = "True", True, False), Nothing, Nothing, lstBlankFoldersList, lstFoldersList, eList, False, Nothing, "", True)

                    _lastDbName = sMDBName
                    _lastQuery = Query

                End If
                ' The same UNION ALL query is rebuilt here whether or not export was requested. It
                ' feeds the mail and _lastQuery, so an email-only task still gets it.
                Dim sqlQueries As New List(Of String)

                Dim entireQuery As String = ""
                If Not IsNothing(EnumeratedSharedFoldersList) Then
                    For i As Int32 = 0 To UBound(EnumeratedSharedFoldersList)
                        booOBJ = (i = 0)
                        If ISEmpty(Trim(EnumeratedSharedFoldersList(i))) = False Then
                            Permreports.PutUNCFolderPathName(EnumeratedSharedFoldersList(i))

                            If Not String.IsNullOrWhiteSpace(entireQuery) Then
                                entireQuery &= Space(1) & "UNION ALL" & Space(1)
                            End If

                            entireQuery &= Permreports.QueryWithoutReportFilter
                        End If
                    Next i
                End If

                entireQuery &= Space(1) & Permreports.GroupBy & Permreports.OrderBy

                _lastDbName = sMDBName
                _lastQuery = entireQuery

                sqlQueries.Add(entireQuery)

                WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, "SQL - E-Mail - Query -" & entireQuery, "Schedule", "PrepareFolderVulnerabilitiesReport", Nothing)

                If strIsEmailandExport = "Y" Then
                    txtStatus.Text = "Emailing report..."
                    Me.Refresh()

                    ' The mail wraps the single combined query with MakeQueryForMultiple. It also
                    ' passes the SQL connection settings from ADConnectionManager so the mailer
                    ' can run the query against sMDBName itself.
                    mailer.SendMailInScheduleMode(strSubjectLine, strReceiverMailID, strMailBody, ExportFormat, ZipAttachment, mailer.MakeQueryForMultiple(sqlQueries), ADConnectionManager.CurrentAuthMode, sMDBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, "", IIf(strUnknownAccounts = "True", True, False), Nothing, Nothing, lstBlankFoldersList, lstFoldersList, eList, False, Nothing, "", "", mGlob.gstrLicenseType, True)
                    sqlQueries = Nothing
                End If
                sqlQueries = Nothing
                _progressControl.Increment()
            End If

            If strIsEmailandExport = "Y" Then
                txtStatus.Text = "Emailing report..."
                Me.Refresh()
            Else
                txtStatus.Text = "Exporting report..."
                Me.Refresh()
            End If

            ' The export is finalized only when an exporter was created. The staged Email folder
            ' is then deleted recursively along with any leftover attachments.
            If strIsExportReport = "Y" AndAlso Not IsNothing(Exporter) Then Exporter.EndCustomExportprocess(ExportA, "")
            If IO.Directory.Exists(ReportExportFolderPath("Email")) Then IO.Directory.Delete(ReportExportFolderPath("Email"), True)

            Permreports = Nothing

        End If
' Cleanup is reached on success, when share preparation fails, and after ErrHandler. Each release
' step is therefore guarded against objects that were never created.
Cleanup:
        If Not IsNothing(varSharedFoldersList) Then varSharedFoldersList = Nothing
        If Not IsNothing(EnumeratedSharedFoldersList) Then EnumeratedSharedFoldersList = Nothing

        ' The validator stream is closed only when validation was enabled, covering the case where
        ' an error happened while it was still open.
        If strIsValidateShares = "Y" AndAlso Not IsNothing(ValidatorInfo.OpenValidatorStream) Then ValidatorInfo.OpenValidatorStream.Close()
        If Not IsNothing(objConSrc) Then objConSrc.Dispose()
        If Not IsNothing(objConDest) Then objConDest.Dispose()

        Permreports = Nothing
        ExportA = Nothing
        Exit Sub
ErrHandler:

        ' The error is logged with its number and description. Resume Cleanup then clears it and
        ' continues at Cleanup, so the method returns normally to its caller instead of raising.
        WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderPermissionsReportEx", Nothing)
        Resume Cleanup
    End Sub

End Class
