Option Explicit On 

Imports System.Drawing.Printing
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Partial Class ReportExportForm
    Inherits System.Windows.Forms.Form

    Private Sub ExportVulnerabilityReport(ByVal sendMailOption As String, ByVal mailServer As String, ByVal mailFrom As String, ByVal mailTo As String, ByVal mailCc As String, ByVal mailBcc As String, ByVal mailSubject As String, ByVal attachOption As String)

        ' With On Error GoTo 0, a failing step stops the export and the error is passed to the
        ' caller, so later steps do not run after an earlier one has failed.
        On Error GoTo 0
        Dim sharesListRequired As Boolean, usersListRequired As Boolean, printerFound As Boolean
        Dim printer As Object, reports As Object, selectedPrinter As String
        Dim domainOrHost As String = "", attachReport As Boolean, permissionTable As DataTable, printerEnumerator As System.Collections.IEnumerator
        selectedPrinter = ""

        ' An empty printer name skips the check; otherwise the name must exactly match an
        ' installed printer or no report is produced.
        If _printerName <> "" Then
            printerFound = False

            printerEnumerator = PrinterSettings.InstalledPrinters.GetEnumerator()
            While printerEnumerator.MoveNext()
                printer = printerEnumerator.Current
                If printer = _printerName Then
                    selectedPrinter = printer
                    printerFound = True
                    Exit While
                End If
            End While
            ' The enumerator is disposed only when it implements IDisposable.
            If TypeOf printerEnumerator Is IDisposable Then
                TryCast(printerEnumerator, IDisposable).Dispose()
            End If
            If Not printerFound Then Exit Sub
        End If


        With _dataHandler
            ' Clearing the columns gives the report a fresh grid layout.
            .GFrm.ReportGrid.ColumnCount = 0
            .GStr_Resource = "Vulnerabilities"
            ReportExportPath = .Gstr_ExportPath


            txtStatus.Text = "Collecting report settings..."
            Refresh()


            reports = New NTFSAuditorManager.Reports()


            reports.GObj_DataHandler = _dataHandler

            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode


            ' A BackEndDatabase of 0 selects the file database; any other value selects the SQL
            ' schedule database for this task and table timestamp.
            If BackEndDatabase = 0 Then
                _dataHandler.CheckDb("Vulnerabilities")
            Else
                _dataHandler.CheckScheduleSQLDB("Vulnerabilities", _dataHandler.Gstr_TableTimeStamp, _taskName)
            End If


            ' Both flags are read before the filters are saved, because they decide which filter
            ' lists are stored.
            usersListRequired = reports.IsUsersListSelectionRequiredForSecurityVulnerabilities(_reportSource("Report Name").Value)
            sharesListRequired = reports.IsSharesListSelectionRequiredForSecurityVulnerabilities(_reportSource("Report Name").Value)

            'Load Filter 

            PrepareReportSettings()
            SaveVulnerabilityLevels()

            'Security Vulnerabilities

            If usersListRequired = True Then
                SaveAccountList()
            End If
            ' The progress bar advances even when no list is saved, so each run makes the same
            ' four steps.
            _progressControl.Increment()
            If sharesListRequired Then
                SaveSharedFolders2()
            End If
            _progressControl.Increment()
            txtStatus.Text = "Collecting report..."
            Refresh()


            ' The table prefix is the task name followed by the table timestamp, the same naming
            ' the saved filter tables use.
            PrepareFolderVulnerabilitiesReport(_reportSource("Report Name").Value, _taskName, IIf(BackEndDatabase = 0, .DbName("Vulnerabilities"), .SingleSQLDbName("Vulnerabilities")), .Gstr_TableTaskName & .Gstr_TableTimeStamp, sendMailOption, mailServer, mailFrom, mailTo, mailCc, mailBcc, mailSubject, attachOption, _reportSource("Export").value)

            _progressControl.Increment()

            .GStr_Tab = reports.GetReportName(_reportSource("Report Name").value)

            ' For an export value of "Y1", the domain is used if set, otherwise the host.
            If _reportSource("Export").value = "Y1" Then
                If Not (IsEmpty(.GStr_Domain)) Then
                    domainOrHost = .GStr_Domain
                ElseIf Not (IsEmpty(.GStr_Host)) Then
                    domainOrHost = .GStr_Host
                End If
            End If

            ' This repeats the domain-or-host choice for mail, so it is set even when the export
            ' value is not "Y1".
            If sendMailOption = "Y1" Then

                If Not (IsEmpty(.GStr_Domain)) Then
                    domainOrHost = .GStr_Domain
                ElseIf Not (IsEmpty(.GStr_Host)) Then
                    domainOrHost = .GStr_Host
                End If

                permissionTable = New System.Data.DataTable
                SavePermissionDataInTableForReportViwer(ReportGrid, permissionTable)

                ' Only the exact value "Y" attaches the report.
                If attachOption = "Y" Then
                    attachReport = True
                Else
                    attachReport = False
                End If
                SendPowerMail(.Gstr_ExportPath, mailFrom, mailTo, mailSubject, mailCc, mailBcc, .Gstr_ExportFormat, attachReport, domainOrHost, .GStr_Tab, "SELECT * FROM [tblPermissions]", .Gstr_ExportPath & "\TempPermissionForPrint.ark", False, "", True, permissionTable)

            End If
            _progressControl.Increment()
        End With

        reports = Nothing

    End Sub

    ''' <summary>
    ''' Copies this task's level options for the chosen report from the settings database into the
    ''' report database.
    ''' </summary>
    Private Sub PrepareReportSettings()

        On Error Resume Next
        Dim dr1 As Object = Nothing, dr2 As Object = Nothing, dr3 As Object = Nothing, dr4 As Object = Nothing
        Dim bl1 As Boolean = False, bl2 As Boolean = False, bl3 As Boolean = False, bl4 As Boolean = False


        If BackEndDatabase = 0 Then

            bl1 = OpenConnection(dr1, mGlob.CurrentPath("NTFSSAInfo.src", True))
            bl2 = OpenConnection(dr2, _dataHandler.DbName("Vulnerabilities"))
            bl3 = OpenRecordSet(dr3, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_reportSource("Report Name").value), dr1, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ' WHERE 1=2 returns no rows; the recordset is opened only to add new rows to the
            ' table.
            bl4 = OpenRecordSet(dr4, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", dr2, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
        Else
            bl1 = OpenDBConnectionEx(dr1, ADConnectionManager.GetSQLDBName)
            bl2 = OpenDBConnectionEx(dr2, _dataHandler.SingleSQLDbName("Vulnerabilities"))
            bl3 = OpenRecordsetEx(dr1, dr3, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "InfotblFolderPermReportLevelOptions] WHERE TaskName = " & Quotes(_taskName) & " AND ReportID = " & Quotes(_reportSource("Report Name").value))
            ' The target table name joins the SQL table prefix, task name and timestamp, so each
            ' run writes to its own table.
            bl4 = OpenRecordsetEx(dr2, dr4, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & _dataHandler.Gstr_TableTaskName & _dataHandler.Gstr_TableTimeStamp & "tblFolderPermReportLevelOptions] WHERE 1=2")
        End If

        ' A connection or recordset is used only when every open it depends on succeeded.
        If bl1 = True Then
            If bl2 = True Then
                If bl3 = True Then
                    If bl4 = True Then

                        Do Until dr3.EOF

                            dr4.AddNew()

                            dr4("TaskName").Value = dr3("TaskName").Value
                            dr4("ReportID").Value = dr3("ReportID").Value
                            dr4("Hide Identical Permissions").Value = dr3("Hide Identical Permissions").Value
                            dr4("CanHighlight").Value = dr3("CanHighlight").Value
                            dr4("ErrorDetails").Value = dr3("ErrorDetails").Value
                            dr4("IncludeErrors").Value = dr3("IncludeErrors").Value
                            dr4("Include Member").Value = dr3("Include Member").Value
                            dr4("Include Files").value = dr3("Include Files").value

                            dr4.Update()
                            dr3.MoveNext()

                        Loop

                        If BackEndDatabase = 0 Then
                            CloseRecordset(dr4, True)
                        Else
                            CloseRecordsetEx(dr4)
                        End If

                    End If

                    If BackEndDatabase = 0 Then
                        CloseRecordset(dr3, True)
                    Else
                        CloseRecordsetEx(dr3)
                    End If
                End If

                If BackEndDatabase = 0 Then
                    CloseConnection(dr2)
                Else
                    CloseDBConnectionEx(dr2)
                End If
            End If

            If BackEndDatabase = 0 Then
                CloseConnection(dr1)
            Else
                CloseDBConnectionEx(dr1)
            End If
        End If

        ' Any handle still set is closed again here, whichever branch above ran.
        If Not dr4 Is Nothing Then
            If BackEndDatabase = 0 Then
                CloseRecordset(dr4, True)
            Else
                CloseRecordsetEx(dr4)
            End If
        End If
        If Not dr3 Is Nothing Then
            If BackEndDatabase = 0 Then
                CloseRecordset(dr3, True)
            Else
                CloseRecordsetEx(dr3)
            End If
        End If
        If Not dr1 Is Nothing Then
            If BackEndDatabase = 0 Then
                CloseConnection(dr1)
            Else
                CloseDBConnectionEx(dr1)
            End If
        End If
        If Not dr2 Is Nothing Then
            If BackEndDatabase = 0 Then
                CloseConnection(dr2)
            Else
                CloseDBConnectionEx(dr2)
            End If
        End If
    End Sub

End Class
