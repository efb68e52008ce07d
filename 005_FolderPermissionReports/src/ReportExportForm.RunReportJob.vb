' Runs one scheduled report job for this form. It checks that the requested printer is installed
' and rebuilds this task's rows in tblReportConfig. It then works out which domains and servers
' the report covers, from the schedule's Option ("All", "Selected" or a single source) and, when
' the report needs it, from each tblCriteria2 row. Those arrays go to CollectReport once per
' criteria row, or once overall, while the fields _reportRows and _pageIndex track their sizes.
' The collected query then fills the grid, and the report is exported and mailed only when
' flagged, under a name taken from the last source handled.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.ReportServices
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sendMail and sendAsHtml act as flags only when they are exactly "Y"; the mail arguments are
    ''' passed unchanged to SendPowerMail.
    ''' </summary>
    Private Sub RunReportJob(ByVal sendMail As String, ByVal notifyOption As String, ByVal mailServer As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal mailTo As String, ByVal sendAsHtml As String)
        ' Runtime errors are not suppressed, so a failed query, insert or export stops the job
        ' and is passed to the caller.
        On Error GoTo 0
        Dim isCriteriaRequired As Boolean
        Dim isOnlyDomainReport As Boolean
        Dim criteriaIndex As Short
        Dim printerFound As Boolean
        Dim criteriaRs As Object
        Dim domainRs As Object
        Dim reportConn As Object
        Dim reports As Object
        Dim scheduleRs As Object
        Dim printerItem As Object
        Dim serverName As String
        Dim tempText As String
        Dim sourceName As String
        Dim criteriaValue As String
        Dim printerName As String
        Dim exportName As String
        Dim reportQuery As String
        Dim criteriaPrefix As String
        ' A bound of -1 gives zero-length arrays, so ReDim Preserve can grow them from nothing and
        ' CollectReport never receives an unallocated array when no source is added.
        Dim domainList(-1) As Object
        Dim criteriaList() As Object
        Dim serverList(-1) As Object
        Dim sendHtml As Boolean
        Dim printerEnum As System.Collections.IEnumerator
        sourceName = ""
        printerName = ""
        reportQuery = ""
        ' An empty _printerName skips the printer check entirely.
        If _printerName <> "" Then
            printerFound = False
            printerEnum = PrinterSettings.InstalledPrinters.GetEnumerator
            While printerEnum.MoveNext
                printerItem = printerEnum.Current
                ' Installed printer names are compared with the requested name, and the loop stops
                ' at the first match.
                If printerItem = _printerName Then
                    printerName = printerItem
                    printerFound = True
                    Exit While
                End If
            End While
            If TypeOf printerEnum Is IDisposable Then
                TryCast(printerEnum, IDisposable).Dispose()
            End If
            ' When the named printer is not installed, the job returns before touching any
            ' database, so nothing is collected, exported or mailed, and no message is shown.
            If printerFound = False Then
                Exit Sub
            End If
        End If
        With _dataHandler
            ' Drops the columns left in the grid by an earlier run before the report is filled
            ' again.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Reports"
            .CheckDb(".")
            reportConn = CreateObject("ADODB.Connection")
            reportConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
            ' Earlier config rows for this task are deleted first, so the inserts below describe
            ' only this run instead of piling up duplicates.
            reportConn.Execute("Delete from tblReportConfig where TaskName = " & mGlob.Quotes(_taskName))
            CopyCriteria1()
            CopyCriteria2()
            scheduleRs = CreateObject("ADODB.RecordSet")
            scheduleRs.CursorLocation = 3
            ' Both sides of the task name are lower-cased, so case differences still match.
            ' Client-side cursor (3), dynamic cursor (2), optimistic locking (3).
            scheduleRs.Open("Select * from tblSchedules Where lcase(TaskName)=" & mGlob.Quotes(LCase(_taskName)) & " And  [STab]=" & mGlob.Quotes(_reportSource("Report Name").value), _connection, 2, 3)
            reports = New NTFSAuditorManager.Reports
            reports.gobj_DataHandler = _dataHandler
            ' With no matching schedule row, no sources are added here; only criteria rows further
            ' down can supply them.
            If Not scheduleRs.EOF Then
                LblStatus.Text = "Collecting report settings..."
                Refresh()
                .GStr_Tab = "Reports-" & _reportSource("Report Name").value
                ' Option is read from the first schedule row only.
                If scheduleRs("Option").value = "All" Then
                    _reportRows = 0
                    _pageIndex = 0
                    isOnlyDomainReport = reports.IsOnlyDomainReport(_reportSource("Report Name").value)
                    System.Windows.Forms.Application.DoEvents()
                    ' Runs before tblDomains is opened; Requery then re-executes the query before
                    ' the loop reads it.
                    InitializeDomainData(False)
                    System.Windows.Forms.Application.DoEvents()
                    domainRs = CreateObject("ADODB.Recordset")
                    domainRs.CursorLocation = 3
                    domainRs.Open("Select * from tblDomains", reportConn, 2, 3)
                    domainRs.Requery()
                    While Not domainRs.EOF
                        ' _pageIndex counts the domains and also sizes the array: at the third
                        ' domain it becomes 3, the array is resized to indexes 0..2, and the name
                        ' is stored at index 2.
                        _pageIndex = _pageIndex + 1
                        ReDim Preserve domainList(_pageIndex - 1)
                        domainList(_pageIndex - 1) = domainRs("Domain Name").value
                        reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(domainRs("Domain Name").value) & ")")
                        domainRs.MoveNext()
                    End While
                    domainRs.Close()
                    domainRs = Nothing
                ElseIf scheduleRs("Option").value = "Selected" Then
                    _reportRows = 0
                    _pageIndex = 0
                    While Not scheduleRs.EOF
                        ' A Src Name with a backslash names a server. For "ABC\HOST", Mid starts
                        ' after position 4 and gives "HOST"; serverList gets "\\HOST" and the
                        ' config row gets "HOST". Nvl turns a null Src Name into "", so the row is
                        ' treated as a domain.
                        If InStr(mGlob.Nvl(scheduleRs("Src Name").value, ""), "\") Then
                            _reportRows = _reportRows + 1
                            ReDim Preserve serverList(_reportRows - 1)
                            serverName = Mid(scheduleRs("Src Name").value, (InStr(scheduleRs("Src Name").value, "\") + 1))
                            serverList(_reportRows - 1) = "\\" & serverName
                            reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(serverName) & ")")
                        Else
                            _pageIndex = _pageIndex + 1
                            ReDim Preserve domainList(_pageIndex - 1)
                            domainList(_pageIndex - 1) = scheduleRs("Src Name").value
                            ' sourceName keeps the last domain seen, and that value later becomes
                            ' the export and mail name.
                            sourceName = scheduleRs("Src Name").value
                            reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(sourceName) & ")")
                        End If
                        scheduleRs.MoveNext()
                    End While
                Else
                    ' Any other Option means one server, taken from the first row's Src Name;
                    ' domainList is cut to a single unset element.
                    _reportRows = 1
                    _pageIndex = 0
                    ReDim serverList(_reportRows - 1)
                    ReDim domainList(_pageIndex)

                    serverList(_reportRows - 1) = "\\" & scheduleRs("Src Name").value
                    reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(scheduleRs("Src Name").value) & ")")
                End If
            End If
            ' Set again because the assignment above runs only when a schedule row exists.
            .GStr_Tab = "Reports-" & _reportSource("Report Name").value
            LblStatus.Text = "Collecting report..."
            Refresh()
            isCriteriaRequired = reports.IsCriteriaRequiredToCollect(_reportSource("Report Name").value)
            If isCriteriaRequired = True Then
                criteriaIndex = 0
                criteriaRs = CreateObject("ADODB.Recordset")
                criteriaRs.Open("Select Criteria2 from tblCriteria2 where TaskName =" & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), _connection, 2, 3)
                While Not criteriaRs.EOF
                    ' A fresh one-element array for each row, so each CollectReport call sees only
                    ' this row's criterion.
                    ReDim criteriaList(0)
                    criteriaPrefix = VB.Left(criteriaRs("Criteria2").value, 2)
                    If criteriaPrefix = ".." Then
                        criteriaValue = criteriaRs("Criteria2").value
                    Else
                        ' For "S:HOST\Data", the prefix is "S:", the backslash is at 7, and
                        ' criteriaValue becomes "S:Data". Values starting with ".." are passed
                        ' whole.
                        criteriaValue = criteriaPrefix & Mid(criteriaRs("Criteria2").value, InStr(criteriaRs("Criteria2").value, "\") + 1)
                    End If
                    criteriaList(0) = criteriaValue
                    ' The string "1" converts to a length of 1, so this tests the first character
                    ' of the prefix.
                    If VB.Left(criteriaPrefix, "1") = "D" Then
                        _pageIndex = 0
                        _reportRows = 0
                        ' The name sits between the two-character prefix and the first backslash:
                        ' "D:CORP\x" has its backslash at 7, so Mid(…, 3, 4) gives "CORP".
                        sourceName = Mid(criteriaRs("Criteria2").value, 3, InStr(criteriaRs("Criteria2").value, "\") - 3)
                        sourceName = GetDomainControllerName(sourceName)
                        ' Len acts as the condition: a nonblank controller name sends the report
                        ' to that single server; otherwise the domain name itself is used.
                        If Len(Trim(sourceName)) Then
                            _reportRows = 1
                            _pageIndex = 0
                            ReDim serverList(0)
                            serverList(0) = "\\" & sourceName
                            reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(sourceName) & ")")
                        Else
                            _pageIndex = 1
                            _reportRows = 0
                            ReDim domainList(_pageIndex)
                            domainList(0) = Mid(criteriaRs("Criteria2").value, 3, InStr(criteriaRs("Criteria2").value, "\") - 3)

                            reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(domainList(0)) & ")")
                        End If

                    ElseIf VB.Left(criteriaPrefix, "1") = "S" Then
                        _pageIndex = 0
                        _reportRows = 1
                        ReDim serverList(0)
                        ' The same slice as for domains, used directly as a server; sourceName
                        ' strips the leading "\\" again.
                        serverList(0) = "\\" & Mid(criteriaRs("Criteria2").value, 3, InStr(criteriaRs("Criteria2").value, "\") - 3)
                        sourceName = Mid(serverList(0), 3)
                        reportConn.Execute("Insert into tblReportConfig (TaskName,ReportID,Detail1) values(" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(_reportSource("Report Name").value) & "," & mGlob.Quotes(sourceName) & ")")
                    End If
                    ' One collection runs per criteria row. A row whose prefix starts with neither
                    ' "D" nor "S" reuses the lists left by the schedule or by the previous row.
                    CollectReport(reports, True, domainList, serverList, criteriaList)
                    criteriaRs.MoveNext()
                End While
                criteriaRs.Close()
                criteriaRs = Nothing
            Else
                ' Without criteria, a single collection runs over the lists built from the
                ' schedule.
                CollectReport(reports, False, domainList, serverList, Nothing)
            End If

            ' The Reports connection is closed before grid filling and export, which use the data
            ' handler's own database path.
            reportConn.Close()
            reportConn = Nothing
            _progressControl.Increment()
            LblStatus.Text = "Exporting report..."
            Refresh()
            reportQuery = reports.Query
            ' The grid header is kept in _logFilePath and later passed to SendPowerMail along with
            ' the query.
            _logFilePath = reports.GetGridHeader
            FillDGrid(.GGrid, reportQuery, .DbName("."), reports.GetGridHeader, False, True)
            .GStr_Tab = reports.GetReportName(_reportSource("Report Name").value)
            If _reportSource("Export").value = "Y" Then
                ' The export name is the part of sourceName after its first backslash, or the
                ' whole value when there is none: "ABC\HOST" gives "HOST". If no source set
                ' sourceName, it stays "".
                If InStr(sourceName, "\") = 0 Then
                    exportName = sourceName
                Else
                    exportName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If

                ' Uses the data handler's export path and format, with the report's display name
                ' held in GStr_Tab.
                ExportReportInSchedule(.GStr_Tab, reportQuery, .DbName("."), .Gstr_ExportPath, .Gstr_ExportFormat, exportName, "")
            End If
            ' This status text appears even when no mail is sent.
            LblStatus.Text = "Emailing report..."
            If sendMail = "Y" Then
                If InStr(sourceName, "\") = 0 Then
                    exportName = sourceName
                Else
                    exportName = Mid(sourceName, InStr(sourceName, "\") + 1)
                End If
                If sendAsHtml = "Y" Then
                    sendHtml = True
                Else
                    sendHtml = False
                End If
                DataAccessHelper.SendPowerMail(.Gstr_ExportPath, mailServer, mailFrom, mailTo, mailSubject, mailBody, .Gstr_ExportFormat, sendHtml, exportName, .GStr_Tab, reportQuery, .DbName("."), True, _logFilePath, False, Nothing)
            End If
            ' The second progress step marks the end of the job; the first came after collection.
            _progressControl.Increment()
            Refresh()
            tempText = ""
            reports = Nothing
            ' The schedule recordset stays open through the whole job and is closed only here.
            scheduleRs.Close()
            scheduleRs = Nothing
        End With
    End Sub

End Class
