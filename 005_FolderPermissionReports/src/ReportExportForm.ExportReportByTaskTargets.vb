' Runs one scheduled report task from start to finish. It checks that the configured printer is
' installed, rebuilds this task's rows in tblReportConfig, and collects report data from either
' the schedule's source list or each saved criteria node. It then loads the combined query into
' the grid and optionally exports it to a file and emails it. The schedule loop and the criteria
' loop share the _reportRows, _pageIndex, serverNames, sourceNames and sourceName state that
' CollectReport and the file naming later read.
Imports System.Drawing.Printing
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sendMail and attachReport act as flags and count as set only when they equal "Y". The mail
    ''' arguments are passed unchanged to SendPowerMail.
    ''' </summary>
    Private Sub ExportReport(ByVal sendMail As String, ByVal exportOption As String, ByVal mailTo As String, ByVal mailCc As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal mailServer As String, ByVal attachReport As String)
        ' With Resume Next, a failing statement is skipped and the method goes on with the next
        ' one. RecordsetAtEnd catches its own errors so the loops can still stop.
        On Error Resume Next
        Dim criteriaRequired As Boolean
        Dim rootNodeCount As Short
        Dim printerFound As Boolean
        Dim criteriaRecordset As Object, configConnection As Object
        Dim reportObject As Object
        Dim scheduleRecordset As Object
        Dim printer As Object
        Dim serverName As String, hostName As String
        Dim sourceName As String
        Dim nodePath As String
        Dim localPrinter As String
        Dim fileName As String
        Dim reportQuery As String
        Dim nodeInfo As String
        Dim sourceNames() As Object = New Object() {}
        Dim criteriaValues() As Object
        Dim serverNames() As Object = New Object() {}
        sourceName = ""
        scheduleRecordset = Nothing
        configConnection = Nothing
        criteriaRecordset = Nothing
        localPrinter = ""
        reportQuery = ""
        Dim printerEnumerator As IEnumerator
        'Check that the configured printer is installed
        If _printerName <> "" Then
            ' The printer check runs only when a printer name is configured. An unmatched name
            ' makes the method return before any database work.
            printerFound = False
            printerEnumerator = PrinterSettings.InstalledPrinters.GetEnumerator()
            Do While printerEnumerator.MoveNext
                printer = printerEnumerator.Current
                If printer = _printerName Then
                    localPrinter = printer
                    printerFound = True
                    Exit Do
                End If
            Loop
            ' Enumerators from InstalledPrinters are disposed only when they implement
            ' IDisposable.
            If TypeOf printerEnumerator Is IDisposable Then TryCast(printerEnumerator, IDisposable).Dispose()
            If Not (printerFound) Then Exit Sub
        End If

        With _dataHandler
            ' Clears the grid columns so that FillDGrid builds them again from the new header.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Reports"
            ' For the Access backend the config connection opens the Jet file named by
            ' DbName("Reports"). Otherwise it opens the SQL database for "Reports".
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call .CheckDb(".")
                configConnection = CreateObject("ADODB.Connection")
                configConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
            Else
                Call .CheckScheduleSQLDB(".", _dataHandler.Gstr_TableTimeStamp, "")
                OpenDBConnectionEx(configConnection, _dataHandler.SingleSQLDbName("Reports"))
            End If
            'Delete the records from tblReportConfig table based on taskname
            configConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] where TaskName = " & Quotes(_taskName))

            'Get the report detail
            Call CopyCriteria1()
            Call CopyCriteria2()

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                scheduleRecordset = CreateObject("ADODB.RecordSet")
                scheduleRecordset.CursorLocation = 3 'To provide client side cursor location
                ' Cursor location 3 is client side, and 2 and 3 are the ADO dynamic cursor and
                ' optimistic lock. TaskName is lowercased on both sides, so the match ignores
                ' case. STab must equal the report name.
                scheduleRecordset.Open("Select * from tblSchedules Where lcase(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_reportSource("Report Name").value), _connection, 2, 3)
            Else
                OpenRecordsetEx_WithLocation(_connection, scheduleRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblSchedules] Where LOWER(TaskName)=" & Quotes(LCase(_taskName)) & " And  [STab]=" & Quotes(_reportSource("Report Name").value), mGlob.CursorLocationEnum.adUseClient)
            End If

            ' The Reports object gets the data handler, and ADConnectionManager gets the current
            ' backend and credentials, before any collection runs.
            reportObject = New NTFSAuditorManager.Reports
            reportObject.gobj_DataHandler = _dataHandler  'set datahandle property for this class
            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode
            ' With no schedule rows, both arrays stay empty and no config rows are inserted here.
            If Not RecordsetAtEnd(scheduleRecordset) Then
                LblStatus.Text = "Collecting report settings..."
                Refresh()
                'Add a tblReportConfig record for each record in tblSchedules for this task
                .GStr_Tab = "Reports-" & _reportSource("Report Name").value

                ' _reportRows counts server entries and _pageIndex counts other sources. Each also
                ' serves as the upper bound plus one of its array.
                _reportRows = 0  'Increment the array variable for assigning value
                _pageIndex = 0
                Do While Not RecordsetAtEnd(scheduleRecordset)
                    ' A source name that contains a backslash is treated as a server, and only the
                    ' text after the first backslash is kept. For example, "DOM\FS01" gives
                    ' Detail1 "FS01" and the array entry "\\FS01".
                    If InStr(Nvl(scheduleRecordset("Src Name").value, ""), "\") <> 0 Then
                        _reportRows = _reportRows + 1
                        ' ReDim Preserve grows the array by one slot and keeps the earlier
                        ' entries.
                        ReDim Preserve serverNames(_reportRows - 1)
                        serverName = Mid(scheduleRecordset("Src Name").value, InStr(scheduleRecordset("Src Name").value, "\") + 1)
                        serverNames(_reportRows - 1) = "\\" & serverName
                        configConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(serverName) & ")")
                    Else
                        _pageIndex = _pageIndex + 1
                        ReDim Preserve sourceNames(_pageIndex - 1)
                        sourceNames(_pageIndex - 1) = scheduleRecordset("Src Name").value
                        ' sourceName keeps only the last non-server source. That value later names
                        ' the export and mail files.
                        sourceName = scheduleRecordset("Src Name").value
                        configConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(sourceName) & ")")
                    End If
                    scheduleRecordset.MoveNext()
                Loop
            End If
            .GStr_Tab = "Reports-" & _reportSource("Report Name").value
            LblStatus.Text = "Collecting report..."
            Refresh()
            'Get the IDs of reports which does not needed to collect critetria
            criteriaRequired = reportObject.IsCriteriaRequiredToCollect(_reportSource("Report Name").value)

            If criteriaRequired = True Then
                rootNodeCount = 0   'To set the no of rootnode
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    criteriaRecordset = CreateObject("ADODB.Recordset")
                    criteriaRecordset.Open("Select Criteria2 from [tblCriteria2] where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_reportSource("Report Name").value), _connection, 2, 3)
                Else
                    OpenRecordsetEx_WithLocation(_connection, criteriaRecordset, "Select Criteria2 from [" & ADConnectionManager.GetSQLTablesName() & "InfotblCriteria2] where TaskName =" & Quotes(_taskName) & " and ReportID = " & Quotes(_reportSource("Report Name").value), mGlob.CursorLocationEnum.adUseClient)
                End If
                Do While Not RecordsetAtEnd(criteriaRecordset)
                    ' Each node gets a fresh one-element criteria array, so no path carries over
                    ' from the previous row.
                    ReDim criteriaValues(0) 'Reset the array for childnodes
                    nodeInfo = Strings.Left(criteriaRecordset("Criteria2").value, 2)         'Get the Node info for getting the path of each node
                    ' The first two characters are the node prefix, and ".." marks a root, whose
                    ' whole text is its path. Otherwise the path is the prefix plus the text after
                    ' the first backslash. For example, "S1FS01\Data" gives "S1Data".
                    If nodeInfo = ".." Then       'Root node do not have the node info property. So the path of a rootnode will be first two characters of Rootnode Text
                        nodePath = criteriaRecordset("Criteria2").value
                    Else
                        nodePath = nodeInfo & Mid(criteriaRecordset("Criteria2").value, InStr(criteriaRecordset("Criteria2").value, "\") + 1)
                    End If
                    criteriaValues(0) = nodePath

                    ' Only the first prefix character chooses the target. Other letters leave the
                    ' arrays and counters as the previous row or the schedule loop left them.
                    Select Case Strings.Left(nodeInfo, 1)
                        Case "D"   'Distribution List
                            ' Counters reset per node so that CollectReport sees only this node's
                            ' target.
                            _pageIndex = 0
                            _reportRows = 0
                            ' The name runs from the third character up to the first backslash.
                            ' For "D1GRP\x", InStr is 6, so Mid(…,3,3) gives "GRP".
                            sourceName = Mid(criteriaRecordset("Criteria2").value, 3, InStr(criteriaRecordset("Criteria2").value, "\") - 3)
                            sourceName = GetDomainControllerName(sourceName)
                            ' A non-blank result from GetDomainControllerName is used as a server
                            ' target. Otherwise the raw name goes into sourceNames.
                            If Len(Trim(sourceName)) Then 'Distribution List exists
                                _reportRows = 1
                                _pageIndex = 0
                                ReDim serverNames(0)
                                serverNames(0) = "\\" & sourceName
                                configConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(sourceName) & ")")  'Distribution lists
                            Else
                                _pageIndex = 1
                                _reportRows = 0
                                ' ReDim sourceNames(1) makes two slots, and only index 0 is
                                ' filled.
                                ReDim sourceNames(_pageIndex)
                                sourceNames(0) = Mid(criteriaRecordset("Criteria2").value, 3, InStr(criteriaRecordset("Criteria2").value, "\") - 3)
                                configConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(sourceNames(0)) & ")") 'To Email Id
                            End If
                        Case "S" 'Server
                            _pageIndex = 0
                            _reportRows = 1
                            ReDim serverNames(0)
                            ' For "S1FS01\Data", InStr is 7, so Mid(…,3,4) gives "FS01" and the
                            ' entry becomes "\\FS01". sourceName then strips the two leading
                            ' backslashes back to "FS01".
                            serverNames(0) = "\\" & Mid(criteriaRecordset("Criteria2").value, 3, InStr(criteriaRecordset("Criteria2").value, "\") - 3)
                            'Setting processing domain to the selected Server
                            sourceName = Mid(serverNames(0), 3)
                            configConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail1) values(" & Quotes(_taskName) & "," & Quotes(_reportSource("Report Name").value) & "," & Quotes(sourceName) & ")") 'Server names
                    End Select
                    ' Collection runs once per criteria row, with that row's path and the arrays
                    ' set just above.
                    Call CollectReport(reportObject, True, sourceNames, serverNames, criteriaValues)
                    criteriaRecordset.MoveNext()
                Loop
                criteriaRecordset.Close()
                criteriaRecordset = Nothing
            Else
                ' Without criteria, collection runs once with whatever the schedule loop gathered.
                Call CollectReport(reportObject, False, sourceNames, serverNames, Nothing)
            End If
            'End Add ReportConfig criteria record.

            configConnection.Close()
            configConnection = Nothing

            Call _progressControl.Increment()
            LblStatus.Text = "Exporting report..."
            Refresh()
            ' The query joins the unfiltered query, one space, and then GroupBy and OrderBy with
            ' no separator between them.
            reportQuery = reportObject.QueryWithoutReportFilter + Space(1) & reportObject.GroupBy & reportObject.OrderBy
            ' The header text kept in _logFilePath is passed later to SendPowerMail.
            _logFilePath = reportObject.GetGridHeader  'Hide the Group column, Group & Report Filter Collumn
            ' The grid reads from the "." database chosen by backend, with the same header as the
            ' export.
            Call FillDGrid(.GGrid, reportQuery, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), .SingleSQLDbName(".")), reportObject.GetGridHeader, False, True)
            ' GStr_Tab now holds the display report name, which the export and mail use as the
            ' title.
            .GStr_Tab = reportObject.GetReportName(_reportSource("Report Name").value)  'Get the report name and assign reportname to gstr_tab

            If _reportSource("Export").value = "Y" Then
                ' The file name comes from the last sourceName set by either loop. If that name
                ' contains a backslash, only the text after the first one is used.
                If InStr(sourceName, "\") = 0 Then  'If the servername is a local Systemname
                    fileName = sourceName
                Else
                    fileName = Mid(sourceName, InStr(sourceName, "\") + 1)  'If the servername is a remote systemname
                End If
                Dim strDatabaseName As String = String.Empty
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strDatabaseName = .DbName(".")
                Else
                    strDatabaseName = .SingleSQLDbName(".")
                End If

                ' The export writes to the handler's configured path and format, using the same
                ' query as the grid.
                Call ExportReportInSchedule(.GStr_Tab, reportQuery, strDatabaseName, .Gstr_ExportPath, .Gstr_ExportFormat, fileName, "")
            End If

            ' The status is set before the mail check, so it shows even when no mail is sent.
            LblStatus.Text = "Emailing report..."
            If sendMail = "Y" Then
                If InStr(sourceName, "\") = 0 Then  'If the servername is a local Systemname
                    fileName = sourceName
                Else
                    fileName = Mid(sourceName, InStr(sourceName, "\") + 1)  'If the servername is a remote systemname
                End If
                Dim blnSplit As Boolean
                ' An attachReport of "Y" turns on the split flag passed to SendPowerMail.
                If attachReport = "Y" Then
                    blnSplit = True
                Else
                    blnSplit = False
                End If
                Dim strDatabaseName As String = String.Empty
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strDatabaseName = .DbName(".")
                Else
                    strDatabaseName = .SingleSQLDbName(".")
                End If
                Call SendPowerMail(.Gstr_ExportPath, mailTo, mailCc, mailServer, mailSubject, mailBody, .Gstr_ExportFormat, blnSplit, fileName, .GStr_Tab, reportQuery, strDatabaseName, True, _logFilePath, False, Nothing)
            End If


            ' The second progress step marks the end of export and mail.
            Call _progressControl.Increment()
            Call Me.Refresh()
            hostName = ""
            reportObject = Nothing
            ' The schedule recordset stays open until here because it was opened before either
            ' loop. The criteria recordset was closed right after its loop.
            scheduleRecordset.Close()
            scheduleRecordset = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Returns the recordset's EOF flag. If reading it throws, for example on Nothing or a closed
    ''' recordset, the result is True, so callers' loops end instead of failing.
    ''' </summary>
    Private Function RecordsetAtEnd(ByVal recordset As Object) As Boolean
        Try
            Return recordset.EOF
        Catch
            Return True
        End Try
    End Function

End Class
