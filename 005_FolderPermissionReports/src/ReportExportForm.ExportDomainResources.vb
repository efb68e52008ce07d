' Runs scheduled report exports, resolving each domain of a scan profile and producing per-domain
' or per-computer reports that are exported to files and/or emailed. ProcessDomainComputers drives
' the flow: it prepares the backend tables, gets the profile's domain list, makes sure each domain
' has a stored computer list, then hands each domain to ExportDomainResource (domain-level
' resources) or ExportProfileComputers (one report per listed host). Both export methods share the
' form's _dataHandler, which they load with the resource, domain and host before calling the
' collector's Collect, then read its DefaultQuery to fill ReportGrid, export and mail.
' ADConnectionManager is given the backend settings before any collection runs.
Imports System.Drawing.Printing
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

#Region " Power export standard reports "
    ''' <summary>
    ''' Entry point for one scheduled report: the per-domain work happens inside the loop, and the
    ''' two progress increments bracket the whole run. Errors jump to ErrHandle, which logs and
    ''' resumes at Cleanup, so the second increment also happens after a failure.
    ''' </summary>
    Private Sub ProcessDomainComputers(ByRef gstrmain_profile As String, ByRef gstr_Resource As String, ByRef gstr_ReportName As String, ByRef gstr_ScheduleName As String, ByRef gnum_DomainOption As Short, ByRef gstr_ScanProfileName As String, ByRef gEnm_ComputerListOption As mVariables.ScanProfileTypeEnum, ByRef gstr_DomainList As String, ByRef gstr_ExportInclude As String, ByRef gstr_ExportFormat As String, ByRef gstr_PrintInclude As String, ByRef gstr_PrinterName As String, ByVal gstr_emailInclude As String, ByVal gstr_emailSMTPServer As String, ByVal gstr_emailToAddress As String, ByVal gstr_emailFromAddress As String, ByVal gstr_emailBody As String, ByVal gstr_emailAttachment As String, ByVal gstr_emailSubject As String, ByVal gstr_emailOption As String)
        On Error GoTo ErrHandle
        Dim profileflg As Boolean
        Dim lbln_CustomDomain As Boolean
        Dim lgnum_count As Integer
        Dim lstr_ComputerList As String
        Dim vnt_RetDomainArray As Object = Nothing
        Dim vntOU As Object = Nothing
        lstr_ComputerList = String.Empty
        ' The backend tables must exist before the profile's computer lists are read or saved;
        ' Access and SQL Server use different check routines, the SQL one scoped by the table
        ' timestamp prefix.
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Check whether All Tables Exist or Copy from the Main DB
            _dataHandler.CheckDb(gstr_Resource)
        Else
            ' Check whether All Tables Exist or Copy from the Main DB
            _dataHandler.CheckScheduleSQLDB(gstr_Resource, _dataHandler.Gstr_TableTimeStamp, "")
        End If
        _progressControl.Increment()
        ' vnt_RetDomainArray is filled by reference with the profile's domains; a False return or
        ' an empty result skips all exports but still reaches Cleanup.
        If DataAccessHelper.GetDomainListForScanProfile(gstr_ScanProfileName, vnt_RetDomainArray, vntOU, gstr_ScheduleName) = True Then
            If IsNothing(vnt_RetDomainArray) = False Then
                ' Decided once for the resource: True sends each domain to ExportDomainResource,
                ' False to the per-host ExportProfileComputers.
                lbln_CustomDomain = mGlob.IsDomainResourceName(gstr_Resource)
                For lgnum_count = 0 To UBound(vnt_RetDomainArray)
                    ' Defaults to True so a domain whose computer list is already stored goes
                    ' straight to export; only a failed save below turns it False.
                    profileflg = True
                    ' On SQL Server the table name carries the SQL tables prefix and the run's
                    ' timestamp, e.g. prefix "X_" and stamp "123" give
                    ' [X_123tblProfileComputerList].
                    If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        lstr_ComputerList = "[" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList]"
                    Else
                        lstr_ComputerList = "tblProfileComputerList"
                    End If
                    ' When no row exists for this profile and domain, the computer list is built
                    ' and saved first, and its result decides whether the domain is exported.
                    If Me.RecordExists("SELECT [Profile Name] FROM " & lstr_ComputerList & " WHERE [Profile Name] = " _
                    & mGlob.Quotes(gstr_ScanProfileName) & " AND [Domain Name] = " & mGlob.Quotes(vnt_RetDomainArray(lgnum_count)), gstrmain_profile) = False Then
                        profileflg = DataAccessHelper.SaveComputerListForScanProfile(gstrmain_profile, gstr_ScanProfileName, gEnm_ComputerListOption, vnt_RetDomainArray(lgnum_count), _dataHandler.Gstr_TableTimeStamp)
                    End If
                    If profileflg = True Then
                        If lbln_CustomDomain = True Then
                            ' Passes the domain as the scope, a fixed 2 as the domain option and
                            ' the scan profile name in the domain-list position.
                            Me.ExportDomainResource(gstrmain_profile, _taskName, gstr_Resource, gstr_ReportName, vnt_RetDomainArray(lgnum_count), 2, gstr_ScanProfileName, gEnm_ComputerListOption, gstr_ExportInclude, gstr_ExportFormat, gstr_PrintInclude, gstr_PrinterName, gstr_emailInclude, gstr_emailSMTPServer, gstr_emailToAddress, gstr_emailFromAddress, gstr_emailBody, gstr_emailAttachment, gstr_emailSubject, gstr_emailOption)
                        Else
                            Me.ExportProfileComputers(gstrmain_profile, _taskName, gstr_Resource, gstr_ReportName, vnt_RetDomainArray(lgnum_count), gstr_ScanProfileName, gEnm_ComputerListOption, gstr_ExportInclude, gstr_ExportFormat, gstr_PrintInclude, gstr_PrinterName, gstr_emailInclude, gstr_emailSMTPServer, gstr_emailToAddress, gstr_emailFromAddress, gstr_emailBody, gstr_emailAttachment, gstr_emailSubject, gstr_emailOption)
                        End If
                    Else
                        ' A failed save is treated as an empty domain: it is logged and the loop
                        ' moves to the next domain.
                        DataAccessHelper.WriteToLogFile(DataAccessHelper.ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), 0, "No computers were found in the " & mGlob.Quotes(vnt_RetDomainArray(lgnum_count)) & " domain for " & mGlob.Quotes(gstr_ScanProfileName) & " profile.", "Schedule", "PrepareStandardReportData", gstr_ScheduleName)
                    End If
                Next
            End If
        End If

Cleanup:
        If Not IsNothing(vnt_RetDomainArray) Then
            vnt_RetDomainArray = Nothing
        End If
        _progressControl.Increment()
        Exit Sub
ErrHandle:
        DataAccessHelper.WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "PrepareStandardReportData", Nothing)
        Resume Cleanup
    End Sub

    ''' <summary>
    ''' Builds one report for a single scope. Runs under On Error Resume Next, so a failing step is
    ''' skipped and the remaining export and mail steps still run with whatever state exists.
    ''' </summary>
    Private Sub ExportDomainResource(ByRef gstrmain_profile As String, ByRef gstr_TaskName As String, ByRef gstr_Resource As String, ByRef gstr_ReportName As String, ByRef gstr_Scope As String, ByRef gnum_DomainOption As Short, ByRef gstr_DomainList As String, ByRef gEnm_ComputerListOption As mVariables.ScanProfileTypeEnum, ByRef gstr_ExportInclude As String, ByRef gstr_ExportFormat As String, ByRef gstr_PrintInclude As String, ByRef gstr_PrinterName As String, ByVal gstr_emailInclude As String, ByVal gstr_emailSMTPServer As String, ByVal gstr_emailToAddress As String, ByVal gstr_emailFromAddress As String, ByVal gstr_emailBody As String, ByVal gstr_emailAttachment As String, ByVal gstr_emailSubject As String, ByVal gstr_emailOption As String)
        On Error Resume Next
        Dim blnstatus As Boolean
        Dim lbln_PrinterFound As Boolean
        Dim Dirobj As Object
        Dim lobj_Printer As Object
        Dim strComputer As String
        Dim lstr_ReportPrintName As String
        Dim lstr_HostName As String
        Dim lstr_domainName As String = ""
        lstr_ReportPrintName = String.Empty
        Dim v_flag As Boolean
        ' When a printer is named, the whole export is abandoned if it is not installed; a match
        ' rewrites the ByRef printer name with the installed entry.
        If gstr_PrinterName <> "" Then
            lbln_PrinterFound = False
            For Each lobj_Printer In PrinterSettings.InstalledPrinters
                If lobj_Printer = gstr_PrinterName Then
                    gstr_PrinterName = lobj_Printer
                    lbln_PrinterFound = True
                    Exit For
                End If
            Next
            If lbln_PrinterFound = False Then
                Exit Sub
            End If
        End If
        ' Clears columns left by a previous report so FillDGrid rebuilds the grid for this query.
        ReportGrid.ColumnCount = 0

        LblStatus.Text = "Collecting..."
        _dataHandler.GStr_Resource = gstr_Resource
        strComputer = gstr_Scope
        ' A scope without a backslash is a domain and leaves the host empty; "CORP\PC01" instead
        ' clears the domain and sets the host to "PC01" (InStr gives 5, Mid starts at 6).
        If InStr(strComputer, "\") = 0 Then
            _dataHandler.GStr_Domain = strComputer
            _dataHandler.GStr_Host = ""
        Else
            _dataHandler.GStr_Domain = ""
            _dataHandler.GStr_Host = Mid(strComputer, InStr(strComputer, "\") + 1)
        End If
        ' The collector type is chosen by the resource name minus its last character, e.g.
        ' "Domains" gives "Domain".
        Dirobj = DataAccessHelper.CreateObjectForARKManager(Microsoft.VisualBasic.Left(gstr_Resource, Len(gstr_Resource) - 1))
        Dirobj.gobj_DataHandler = _dataHandler

        ' Backend type, server and credentials are copied before Collect so ADConnectionManager
        ' matches the database DataAccessHelper is using.
        ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
        ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
        ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
        ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
        ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

        ' The three Domains tabs collect without the custom-domain flag; EnvironmentInfos clears
        ' the collector's connection and credentials and uses its own Collect signature; every
        ' other resource records the domain as the custom domain name and collects with the flag
        ' set.
        If _dataHandler.GStr_Resource = "Domains" And (_dataHandler.GStr_Tab = "Domains-Summary" Or _dataHandler.GStr_Tab = "Domains-Shares" Or _dataHandler.GStr_Tab = "Domains-Applications") Then
            blnstatus = Dirobj.Collect("", "", lstr_domainName, False, gnum_DomainOption, gstr_DomainList)
        ElseIf _dataHandler.GStr_Resource = "EnvironmentInfos" Then
            Dirobj.ConnectionMGRObject = Nothing
            Dirobj.ConnectAsUserName = Nothing
            Dirobj.ConnectAsUserPassword = Nothing
            blnstatus = Dirobj.Collect(lstr_domainName, False, 0, gnum_DomainOption, gstr_DomainList)
        Else
            _dataHandler.GstrCustomDomainName = _dataHandler.GStr_Domain
            blnstatus = Dirobj.Collect("", "", lstr_domainName, True, gnum_DomainOption, gstr_DomainList)
        End If

        LblStatus.Text = "Exporting..."
        ' The grid is filled only when collection succeeded, but export and mail still run using
        ' the collector's DefaultQuery either way.
        If blnstatus = True Then
            Me.FillDGrid(ReportGrid, CStr(Dirobj.DefaultQuery), gstrmain_profile, "", False, True)
        End If
        If gstr_ExportInclude = "Y" Then
            ' The file prefix is the host part of the scope, so "CORP\PC01" with report "Shares"
            ' gives "PC01-Shares", and a plain domain "CORP" gives "CORP-Shares".
            If InStr(strComputer, "\") = 0 Then
                lstr_HostName = strComputer
            Else
                lstr_HostName = Mid(strComputer, InStr(strComputer, "\") + 1)
            End If
            lstr_ReportPrintName = lstr_HostName & "-" & gstr_ReportName
            ExportReportInSchedule(lstr_ReportPrintName, CStr(Dirobj.DefaultQuery), gstrmain_profile, _dataHandler.Gstr_ExportPath, gstr_ExportFormat, lstr_HostName, "")
        End If
        If gstr_emailInclude = "Y" Then
            If InStr(strComputer, "\") = 0 Then
                lstr_HostName = strComputer
            Else
                lstr_HostName = Mid(strComputer, InStr(strComputer, "\") + 1)
            End If
            lstr_ReportPrintName = lstr_HostName & "-" & gstr_ReportName
            ' An email option of "Y" becomes True for SendPowerMail; any other value, including
            ' empty, becomes False.
            If gstr_emailOption = "Y" Then
                v_flag = True
            Else
                v_flag = False
            End If
            DataAccessHelper.SendPowerMail(_dataHandler.Gstr_ExportPath, gstr_emailToAddress, gstr_emailFromAddress, gstr_emailSubject, gstr_emailBody, gstr_emailAttachment, _dataHandler.Gstr_ExportFormat, v_flag, lstr_HostName, lstr_ReportPrintName, CStr(Dirobj.DefaultQuery), gstrmain_profile, False, "", False, Nothing)
        End If
        lstr_domainName = Nothing
        Dirobj = Nothing
    End Sub

    ''' <summary>
    ''' Produces one report per host listed for the profile and domain, reusing one collector and
    ''' the shared _dataHandler for every host. Runs under On Error Resume Next, so a failure on one
    ''' host does not stop the loop or the closing of the recordset and connection.
    ''' </summary>
    Private Sub ExportProfileComputers(ByRef gstrmain_profile As String, ByRef gstr_TaskName As String, ByRef gstr_Resource As String, ByRef gstr_ReportName As String, ByRef gstr_DomainName As String, ByRef gstr_ScanProfileName As String, ByRef gEnm_ComputerListOption As mVariables.ScanProfileTypeEnum, ByRef gstr_ExportInclude As String, ByRef gstr_ExportFormat As String, ByRef gstr_PrintInclude As String, ByRef gstr_PrinterName As String, ByVal gstr_emailInclude As String, ByVal gstr_emailSMTPServer As String, ByVal gstr_emailToAddress As String, ByVal gstr_emailFromAddress As String, ByVal gstr_emailBody As String, ByVal gstr_emailAttachment As String, ByVal gstr_emailSubject As String, ByVal gstr_emailOption As String)
        On Error Resume Next
        Dim blnstatus As Boolean
        Dim lbln_PrinterFound As Boolean
        Dim lbln_Connected As Boolean
        Dim lRecordset As Object
        Dim Dirobj As Object
        Dim lConnection As Object
        Dim lobj_Printer As Object
        Dim lbln_RecordsetOpened As Boolean
        Dim lstr_HostName As String
        Dim lstr_ReportPrintName As String
        Dim lstr_HostDomain As String
        Dim lstr_HostDirectoryPath As String = String.Empty
        lConnection = Nothing
        lRecordset = Nothing
        lstr_ReportPrintName = String.Empty
        lbln_Connected = False
        lbln_RecordsetOpened = False
        Dim v_flag As Boolean
        ' Same printer check as ExportDomainResource: an unknown printer ends the method before
        ' any data is read.
        If gstr_PrinterName <> "" Then
            lbln_PrinterFound = False
            For Each lobj_Printer In PrinterSettings.InstalledPrinters
                If lobj_Printer = gstr_PrinterName Then
                    gstr_PrinterName = lobj_Printer
                    lbln_PrinterFound = True
                    Exit For
                End If
            Next
            If lbln_PrinterFound = False Then
                Exit Sub
            End If
        End If
        ReportGrid.ColumnCount = 0

        Dirobj = DataAccessHelper.CreateObjectForARKManager(Microsoft.VisualBasic.Left(gstr_Resource, Len(gstr_Resource) - 1))
        Dirobj.gobj_DataHandler = _dataHandler

        ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
        ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
        ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
        ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
        ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

        ' Access reads the computer list through ADODB with a forward-only, read-only server
        ' cursor; SQL Server uses the Ex helpers against the timestamp-prefixed table.
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lConnection = CreateObject("ADODB.Connection")
            lRecordset = CreateObject("ADODB.Recordset")
            lbln_Connected = mGlob.OpenConnection(lConnection, gstrmain_profile)
            If lbln_Connected Then
                lbln_RecordsetOpened = mGlob.OpenRecordSet(lRecordset, "SELECT * FROM [tblProfileComputerList] WHERE [Profile Name] = " & mGlob.Quotes(gstr_ScanProfileName) & "AND [Domain Name] = " & mGlob.Quotes(gstr_DomainName), lConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseServer)
            End If
        Else
            lbln_Connected = mGlob.OpenDBConnectionEx(lConnection, gstrmain_profile)
            If lbln_Connected Then
                lbln_RecordsetOpened = mGlob.OpenRecordsetEx(lConnection, lRecordset, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblProfileComputerList] WHERE [Profile Name] = " & mGlob.Quotes(gstr_ScanProfileName) & "AND [Domain Name] = " & mGlob.Quotes(gstr_DomainName))
            End If
        End If
        ' Nothing is collected unless both the connection and the recordset opened.
        If lbln_Connected Then
            If lbln_RecordsetOpened Then
                Do While Not lRecordset.EOF
                    LblStatus.Text = "Collecting..."
                    _dataHandler.GStr_Resource = gstr_Resource
                    lstr_HostName = lRecordset("Host Name").Value
                    ' Users reports are scoped to the host alone with no domain; every other
                    ' resource keeps the domain, which also decides the report name format below.
                    If _dataHandler.GStr_Resource = "Users" Then
                        _dataHandler.GStr_Domain = ""
                        _dataHandler.GStr_Host = lstr_HostName
                    Else
                        _dataHandler.GStr_Domain = gstr_DomainName
                        _dataHandler.GStr_Host = lstr_HostName
                    End If
                    ' Events collectors take an extra third argument; the directory path passed in
                    ' is reset after each host.
                    If _dataHandler.GStr_Resource = "Events" Then
                        blnstatus = Dirobj.Collect(lstr_HostDirectoryPath, False, "")
                    Else
                        blnstatus = Dirobj.Collect(lstr_HostDirectoryPath, False)
                    End If
                    LblStatus.Text = "Exporting..."
                    If blnstatus = True Then
                        Me.FillDGrid(ReportGrid, CStr(Dirobj.DefaultQuery), gstrmain_profile, "", False, True)
                    End If

                    If gstr_ExportInclude = "Y" Then
                        If InStr(lstr_HostName, "\") = 0 Then
                            lstr_HostDomain = lstr_HostName
                        Else
                            lstr_HostDomain = Mid(lstr_HostName, InStr(lstr_HostName, "\") + 1)
                        End If
                        lstr_ReportPrintName = ""
                        ' With a domain set the name includes it, e.g. host "PC01", domain "CORP",
                        ' report "Shares" gives "PC01(CORP)-Shares"; for Users it is
                        ' "PC01-Shares".
                        If _dataHandler.GStr_Domain <> "" Then
                            lstr_ReportPrintName = lstr_HostName & "(" & gstr_DomainName & ")" & "-" & gstr_ReportName
                        Else
                            lstr_ReportPrintName = lstr_HostName & "-" & gstr_ReportName
                        End If
                        ' The full host name goes into the report name, while the part after any
                        ' backslash is passed as the host for export.
                        ExportReportInSchedule(lstr_ReportPrintName, CStr(Dirobj.DefaultQuery), gstrmain_profile, _dataHandler.Gstr_ExportPath, gstr_ExportFormat, lstr_HostDomain, "")
                    End If
                    If gstr_emailInclude = "Y" Then
                        If InStr(lstr_HostName, "\") = 0 Then
                            lstr_HostDomain = lstr_HostName
                        Else
                            lstr_HostDomain = Mid(lstr_HostName, InStr(lstr_HostName, "\") + 1)
                        End If
                        lstr_ReportPrintName = ""
                        If _dataHandler.GStr_Domain <> "" Then
                            lstr_ReportPrintName = lstr_HostName & "(" & gstr_DomainName & ")" & "-" & gstr_ReportName
                        Else
                            lstr_ReportPrintName = lstr_HostName & "-" & gstr_ReportName
                        End If
                        LblStatus.Text = "Emailing.." & Space(1) & lstr_ReportPrintName
                        ' "Y" maps to True for SendPowerMail, anything else to False, evaluated
                        ' per host.
                        If gstr_emailOption = "Y" Then
                            v_flag = True
                        Else
                            v_flag = False
                        End If
                        DataAccessHelper.SendPowerMail(_dataHandler.Gstr_ExportPath, gstr_emailToAddress, gstr_emailFromAddress, gstr_emailSubject, gstr_emailBody, gstr_emailAttachment, _dataHandler.Gstr_ExportFormat, v_flag, lstr_HostName, lstr_ReportPrintName, CStr(Dirobj.DefaultQuery), gstrmain_profile, False, "", False, Nothing)
                    End If
                    lstr_HostDirectoryPath = Nothing
                    ' Without MoveNext the loop would repeat the same host until EOF never
                    ' arrives.
                    lRecordset.MoveNext()
                Loop
            End If
        End If
        Dirobj = Nothing
        ' Cleanup runs on every path that passes the printer check, including when the connection
        ' or recordset never opened.
        mGlob.CloseRecordset(lRecordset, True)
        mGlob.CloseConnection(lConnection)
    End Sub

#End Region
End Class
