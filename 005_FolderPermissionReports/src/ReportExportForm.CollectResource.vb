' Runs the saved schedule for a report task and prints its grid. For each schedule row,
' CollectResource splits the stored source name into domain, host and label values on the shared
' data handler. It then has a collector object gather data, loads the grid, and optionally exports
' or mails the result. Both collection and export read the handler's domain, host, resource and
' tab fields, so these must be set before each Collect call. PrintReport sends a grid to a COM
' print-preview object and logs any failure.
Imports System.Drawing.Printing
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits Form

    ''' <summary>
    ''' Returns at once if a printer name is given but is not installed. Otherwise it loops over
    ''' schedule rows whose task name matches FullFileName (ignoring case) and whose tab matches
    ''' strScheduleTab.
    ''' </summary>
    Private Sub CollectResource(ByRef FullFileName As String, ByRef strScheduleTab As String, ByRef blnSendMails As String, ByRef GetFolder As String, ByRef strZip As String, ByRef strPrinterName As String, ByRef strResource As String, ByRef strSelectedEvents As String, ByRef GetChkHyperLink As String, ByVal blnSendByPowerMail As String, ByVal strMailFrom As String, ByVal strSendTo As String, ByVal strSendCC As String, ByVal strSendBody As String, ByVal strAttachment As String, ByVal strSendsubject As String, ByVal strZipOutput As String)

        ' Any statement that raises an error is skipped and execution continues with the next one,
        ' so a failed step inside the loop does not stop the remaining schedule rows.
        On Error Resume Next
        Dim local_All As String = String.Empty
        Dim drSchedule As Object = Nothing
        Dim strResourcename As String = String.Empty
        Dim str_Domain As String = String.Empty
        Dim strTargetName As String = String.Empty
        Dim only_Host As String = String.Empty
        Dim cntr As Boolean
        Dim objData As Object
        Dim vPrt As Object
        Dim vPrintVal As Boolean
        Dim blnAttach As Boolean
        ' An empty printer name skips the check entirely. A non-empty name must exactly equal one
        ' of the installed printer names, or nothing is collected.
        If strPrinterName <> "" Then
            vPrintVal = False
            For Each vPrt In PrinterSettings.InstalledPrinters
                If vPrt = strPrinterName Then
                    vPrintVal = True
                    Exit For
                End If
            Next

            If vPrintVal = False Then
                Return
            End If
        End If
        Dim obj_DataHandler As DataHandler = _dataHandler
        ' Clears the report grid's columns so each run starts from an empty layout.
        obj_DataHandler.GFrm.ReportGrid.ColumnCount = 0
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            drSchedule = CreateObject("ADODB.RecordSet")
            ' Cursor location 3 is ADO's client-side cursor. The Open call then uses a
            ' forward-only, read-only recordset (0, 1).
            drSchedule.CursorLocation = 3
            drSchedule.Open("Select * from tblSchedules Where lcase(TaskName)=" & mGlob.Quotes(LCase(FullFileName)) & " And  [STab]=" & mGlob.Quotes(strScheduleTab), _connection, 0, 1)
        Else
            DataAccessHelper.OpenRecordsetEx_WithLocation(_connection, drSchedule, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblSchedules] Where LOWER(TaskName)=" & mGlob.Quotes(LCase(FullFileName)) & " And  [STab]=" & mGlob.Quotes(strScheduleTab), mGlob.CursorLocationEnum.adUseClient)
        End If
        ' Each iteration handles one schedule row: it sets the handler fields, collects, fills the
        ' grid, exports or mails, and advances the recordset.
        While drSchedule.EOF = False
            LblStatus.Text = "Collecting..."
            obj_DataHandler.GStr_Resource = strResource
            strResourcename = drSchedule("Src Name").Value
            ' A source name without a backslash is treated as a bare domain, with no host and no
            ' audit label.
            If InStr(strResourcename, "\") = 0 Then
                obj_DataHandler.GStr_Domain = strResourcename
                obj_DataHandler.GStr_Host = ""
                _auditLabel = ""
            Else
                ' The host is everything after the first backslash. The label keeps the characters
                ' after the first one and before that backslash.
                obj_DataHandler.GStr_Host = Mid(strResourcename, InStr(strResourcename, "\") + 1)
                _auditLabel = strResourcename.Substring(1).Substring(0, strResourcename.IndexOf("\") - 1)
                ' The label becomes the domain only for the "Users" resource. Other resources get
                ' an empty domain.
                If strResource = "Users" Then
                    obj_DataHandler.GStr_Domain = _auditLabel
                Else
                    obj_DataHandler.GStr_Domain = ""
                End If
            End If
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                obj_DataHandler.CheckDb(".")
            Else
                obj_DataHandler.CheckScheduleSQLDB(".", obj_DataHandler.Gstr_TableTimeStamp, "")
            End If
            If strResource = "Users and Groups" Then
                objData = DataAccessHelper.CreateObjectForARKManager("User")
            ElseIf strResource = "Shares and Resources" Then
                objData = DataAccessHelper.CreateObjectForARKManager("Resource")
            Else
                ' Drops the last character of the resource name to get the collector type, e.g.
                ' "Groups" (6 chars) becomes "Group".
                objData = DataAccessHelper.CreateObjectForARKManager(Strings.Left(strResource, Len(strResource) - 1))
            End If
            objData.gobj_DataHandler = _dataHandler
            ' Copies the current backend and SQL login settings into ADConnectionManager before
            ' each Collect, so the collector connects with the same database settings.
            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            If obj_DataHandler.GStr_Resource = "Events" Then
                cntr = objData.Collect(local_All, False, "")
            ElseIf obj_DataHandler.GStr_Resource = "Domains" And (obj_DataHandler.GStr_Tab = "Domains-Summary" Or obj_DataHandler.GStr_Tab = "Domains-Shares" Or obj_DataHandler.GStr_Tab = "Domains-Applications") Then
                Dim rtnVal As Int16 = 0
                ' A scan option of 1 means the domain's saved host list is deleted and rebuilt
                ' before collecting. The same value is also passed on to Collect.
                rtnVal = GetScanOption(obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Tab, _taskName)
                If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If rtnVal = 1 Then
                        DeleteTableRows("tblDomainSummaryHostsList", obj_DataHandler.DbName(obj_DataHandler.GStr_Resource), "lcase([Domain Name]) = " & mGlob.Quotes(LCase(obj_DataHandler.GStr_Domain)))
                        SaveDomainSummaryHosts(obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Resource)
                    End If
                Else
                    If rtnVal = 1 Then
                        ' On SQL Server the table name is built from the tables prefix plus the
                        ' handler's timestamp, and only rows for this domain are removed.
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & obj_DataHandler.Gstr_TableTimeStamp & "tblDomainSummaryHostsList" & "]", obj_DataHandler.SingleSQLDbName(obj_DataHandler.GStr_Resource), "LOWER([Domain Name]) = " & mGlob.Quotes(LCase(obj_DataHandler.GStr_Domain)))
                        SaveDomainSummaryHosts(obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Resource)
                    End If
                End If
                cntr = objData.Collect("", "", local_All, False, rtnVal)
            ElseIf obj_DataHandler.GStr_Resource = "EnvironmentInfos" Then
                Dim rtnVal As Int16 = 0
                rtnVal = GetScanOption(obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Tab, _taskName)
                ' This branch always uses DeleteTableRows, whichever backend is active.
                If rtnVal = 1 Then
                    DeleteTableRows("tblDomainSummaryHostsList", obj_DataHandler.DbName(obj_DataHandler.GStr_Resource), "lcase([Domain Name]) = " & mGlob.Quotes(LCase(obj_DataHandler.GStr_Domain)))
                    SaveDomainSummaryHosts(obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Resource)
                End If
                ' Clears the collector's connection manager and credentials before this
                ' collection.
                objData.ConnectionMGRObject = Nothing
                objData.ConnectAsUserName = Nothing
                objData.ConnectAsUserPassword = Nothing
                cntr = objData.Collect(local_All, False, 0, rtnVal)
            Else
                cntr = objData.Collect(local_All, False)
            End If
            ' The progress bar advances twice per schedule row: once after collection and once at
            ' the end of the iteration.
            _progressControl.Increment()
            LblStatus.Text = "Exporting..."
            ' The grid is filled only when Collect reported success. Otherwise the export steps
            ' below still run with whatever the grid holds.
            If cntr = True Then
                FillDGrid(obj_DataHandler.GGrid, objData.DefaultQuery, GetChkHyperLink, "", False, True)
            End If
            If blnSendMails = "Y" Then
                If strResource <> "Users" Then
                    ' Uses the domain if it is non-empty, otherwise the host. IIf evaluates both
                    ' arguments before choosing.
                    str_Domain = IIf(Len(obj_DataHandler.GStr_Domain) <> 0, obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Host)
                Else
                    str_Domain = obj_DataHandler.GStr_Host
                End If
                strTargetName = ""
                only_Host = ""
                ' The target name embeds the label when there is one, e.g. domain "CORP", label
                ' "X", file name "Report" gives "CORP (X)-Report". Without a label it is
                ' "CORP-Report".
                If Not mGlob.ISEmpty(_auditLabel) Then
                    only_Host = _auditLabel
                    strTargetName = str_Domain & " (" & _auditLabel & ")" & "-" & _dataHandler.GStr_FileName
                Else
                    strTargetName = str_Domain & "-" & _dataHandler.GStr_FileName
                    only_Host = str_Domain
                End If
                ExportReportInSchedule(strTargetName, objData.DefaultQuery, GetChkHyperLink, obj_DataHandler.Gstr_ExportPath, GetFolder, str_Domain, "")
            End If
            If blnSendByPowerMail = "Y" Then
                If strResource <> "Users" Then
                    str_Domain = IIf(Len(obj_DataHandler.GStr_Domain) <> 0, obj_DataHandler.GStr_Domain, obj_DataHandler.GStr_Host)
                Else
                    str_Domain = obj_DataHandler.GStr_Host
                End If
                strTargetName = ""
                only_Host = ""
                If Not mGlob.ISEmpty(_auditLabel) Then
                    only_Host = _auditLabel
                    strTargetName = str_Domain & " (" & _auditLabel & ")" & "-" & _dataHandler.GStr_FileName
                Else
                    strTargetName = str_Domain & "-" & _dataHandler.GStr_FileName
                    only_Host = str_Domain
                End If
                LblStatus.Text = "Emailing " & Space(1) & strTargetName
                ' A zip flag of "Y" makes the mail attach the output. Any other value sends it
                ' without attaching.
                If strZipOutput = "Y" Then
                    blnAttach = True
                Else
                    blnAttach = False
                End If

                DataAccessHelper.SendPowerMail(obj_DataHandler.Gstr_ExportPath, strSendTo, strSendCC, strSendsubject, strSendBody, strAttachment, obj_DataHandler.Gstr_ExportFormat, blnAttach, str_Domain, strTargetName, objData.DefaultQuery, GetChkHyperLink, True, "", False, Nothing)

            End If
            ' Clears local_All before the next schedule row's collection.
            local_All = ""
            _progressControl.Increment()
            ' Releases this row's collector; a new one is created on the next iteration.
            objData = Nothing
            drSchedule.MoveNext()
        End While
        ' Closes the recordset after the last row and drops the references.
        drSchedule.Close()
        drSchedule = Nothing
        obj_DataHandler = Nothing
    End Sub

    ''' <summary>
    ''' Builds a print job from objGrid with a fixed product title, the report title and today's
    ''' date, then prints it. Any error is logged, and the printer object is still released through
    ''' Exit_Handler.
    ''' </summary>
    Overloads Sub PrintReport(ByRef strReportTitle As String, ByRef objGrid As Object)
        On Error GoTo Err_Handler
        Dim objARKprinter As Object = CreateObject("ARKPreview_MSH.IobjARKPrinter_MSH")
        objARKprinter.ProductName = "PelveraNTFSSecurityManagementSuite"
        objARKprinter.EvalMsg = _evalMessage
        objARKprinter.Evalversion = False
        objARKprinter.FixedColShade = True
        objARKprinter.FixedRowShade = True
        objARKprinter.Title1(Space(1) & "PelveraNTFSSecurityManagementSuite" & Space(1), , , 14)
        ' Today is formatted with the current culture's default date format.
        objARKprinter.Title3("Date :" & Today, 1, , 10)
        objARKprinter.TitleSeprator = True
        objARKprinter.SourceGrid = objGrid
        objARKprinter.Title2(strReportTitle, , , 10)
        ' Column widths are fitted to content before printing, so the printout uses the adjusted
        ' widths.
        AutoSizeGridColumns(objGrid)
        objARKprinter.PrintReport()
Exit_Handler:
        objARKprinter = Nothing
        Exit Sub

Err_Handler:
        ' Logs the error number and description with "Schedule" and "PrintReport" as context.
        ' Resume then jumps to the cleanup label, so the error never reaches the caller.
        Call DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrintReport", Nothing)
        Resume Exit_Handler
    End Sub

End Class
