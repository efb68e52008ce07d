' Supplies report helpers that load query results into a grid, open the mail dialog or export
' viewer for a report, read saved search-event templates from an XML settings file, and check
' whether alert settings cover a report type. The mail and export entry points share one pattern:
' refresh evaluation state, read the module's unit count and license type, turn the unit count
' into a row limit (-1 for unlimited, the number itself, or EVAL_RECORD_COUNT when blank), then
' pass the query and connection details to the Mailer or report-services Main object. Each
' SQL-based routine has an Ex twin that reads from an MDB file instead. Failures are caught and
' written through mGlob.WriteToLog, not rethrown.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports Pelvera.DirectoryServices

Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' Binds the result of strQuery on an already open connection to Grd, then formats the last
    ''' column and closes the connection on every path. Callers must open ObjCN before each call and
    ''' should not expect it to be open afterwards. An empty query returns before the grid is
    ''' touched.
    ''' </summary>
    Public Sub FillGridEx(ByVal ObjCN As OleDbConnection, ByRef Grd As DataGridView, ByVal strQuery As String)
        Dim da As OleDbDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        If String.IsNullOrEmpty(strQuery) Then Exit Sub
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The grid is emptied and its parent repainted once, then the parent is locked against
            ' redraws until Finally calls LockWindowUpdate(0).
            Grd.Columns.Clear()
            Grd.Parent.Refresh()
            LockWindowUpdate(Grd.Parent.Handle.ToInt32)
            ' The adapter runs only when the connection exists and is open. A closed or missing
            ' connection leaves ds unset, so the next read fails into the Catch, which logs it.
            If Not ObjCN Is Nothing AndAlso ObjCN.State = ConnectionState.Open Then
                da = New OleDbDataAdapter(strQuery, ObjCN)
                ds = New DataSet
                da.Fill(ds, "ResultTable")
            End If
            Err.Clear()
            If ds.Tables("ResultTable").Rows.Count > 0 Then
                Grd.DataSource = ds.Tables("Resulttable")
            Else
                Grd.DataSource = ds.Tables("Resulttable")
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "FillGridView")
        Finally

            ' The last column gets a date-time format, fills the remaining width, and cannot
            ' shrink below the first column's width plus 5; for example, a 120-pixel first column
            ' gives a 125-pixel minimum. The ColumnCount check skips this styling when nothing was
            ' bound.
            If Grd.ColumnCount > 0 Then
                Grd.Columns(Grd.ColumnCount - 1).DefaultCellStyle.Format = "MM/dd/yyyy hh:mm:ss tt"
                Grd.Columns(Grd.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Grd.Columns(Grd.ColumnCount - 1).MinimumWidth = Grd.Columns(0).Width + 5
            End If
            Err.Clear()
            Grd.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' The connection is closed here whatever happened above. Clearing ObjCN affects only
            ' this ByVal parameter, not the caller's variable.
            If ObjCN IsNot Nothing Then
                ObjCN.Close()
                ObjCN = Nothing
            End If
            ' Releases the redraw lock taken before the fill and restores the cursor; both would
            ' otherwise stay in effect after an exception.
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default


        End Try

    End Sub


    ''' <summary>
    ''' Opens the Mailer dialog for a SQL-backed report when IsInteractiveMode is True. After a
    ''' successful send, it saves the SMTP server and sender address if the user changed them. In
    ''' non-interactive mode only the license and settings lookups run.
    ''' </summary>
    Public Function ShowEmailDialog(ByVal ReportName As String, ByVal ServerName As String, ByRef strExportQuery As String, ByVal IsInteractiveMode As Boolean,
                                    ByVal strSQLDBName As String, ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthType As AuthenticationMode2) As Boolean
        Dim IsEvaluation As Boolean
        Dim lRowCount As Long
        Dim objMail As Mailer = Nothing


        Dim strConfigFromAddress As String = ""
        Dim strConfigFromServer As String = ""
        Dim strLicensingMode As String
        Dim strTotalUnits As String = ""
        strLicensingMode = ""
        Try

            ' Refreshes evaluation state before the evaluation-type global is read into
            ' IsEvaluation, which Mailer receives.
            mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")


            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                IsEvaluation = True
            Else
                IsEvaluation = False
            End If


            ' Gives GetPreviousSettings the two locals for the stored SMTP server and sender
            ' address. Whatever they hold afterwards seeds the Mailer and serves as the baseline
            ' for the change check after sending.
            GetPreviousSettings(strConfigFromServer, strConfigFromAddress)

            If (String.Equals("NTFS Change Auditor", "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase)) Then
                strTotalUnits = mVariables.gstrChangeAuditorModuleTotalUnits
                strLicensingMode = mGlob.gstrChangeAuditorLicenseType
            Else
            End If

            If IsInteractiveMode Then

                ' Row limit from the unit count: "Unlimited" gives -1, a numeric string such as
                ' "250" gives 250, and a blank value falls back to EVAL_RECORD_COUNT. Any other
                ' non-numeric value makes CLng throw, which the Catch logs. The Long is narrowed
                ' with CInt for Mailer, so a count above Integer.MaxValue also throws.
                If strTotalUnits = "Unlimited" Then
                    lRowCount = -1

                ElseIf Not ISEmpty(strTotalUnits) Then
                    lRowCount = CLng(strTotalUnits)
                Else
                    lRowCount = EVAL_RECORD_COUNT
                End If
                objMail = New Mailer(mVariables.gstrCurrentModuleName, mVariables.gstrCurrentModuleShortName, mVariables.gstrCurrentModuleVersion, ReportName, System.IO.Path.Combine(mGlob.CurrentPath("", True), "Export"), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), IsEvaluation, CInt(lRowCount), strConfigFromServer, strConfigFromAddress)
                ' The headers are added with ReportName as given; the replacements below come
                ' after them, so the header keeps any ':', '/' or '=' characters.
                objMail.AddReportHeader("Report Name", ReportName)
                objMail.AddReportHeader("Source", ServerName)
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")

                Dim strResult = objMail.ShowEmailDialog(strExportQuery, AuthType, strSQLDBName, strServerName, strUserName, strPassword, licensingmode:=strLicensingMode)

                ' Result codes: 1 is logged as a send error, 0 triggers the settings check, and
                ' any other value does nothing.
                Select Case strResult

                    Case 1
                        mGlob.WriteToLog(Err.Number, "Error occured while sending mail" & If(String.IsNullOrEmpty(strfromaddress), ".", " to " & strfromaddress & "."), "NTFSSecurityManagementSuite-Main-mGlob", "ShowEmailDialog")
                    Case 0
                        ' The comparison ignores case under the invariant culture, so a server or
                        ' address that differs only by letter case is not stored again. A change
                        ' in either value stores both.
                        If String.Compare(objMail.SMTPServerName, strConfigFromServer, True, CultureInfo.InvariantCulture) <> 0 OrElse String.Compare(objMail.FromAddress, strConfigFromAddress, True, CultureInfo.InvariantCulture) <> 0 Then
                            StoreConfigSettings(objMail.SMTPServerName, objMail.FromAddress)
                        End If

                End Select
            End If
            Exit Function
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "ShowEmailDialog")
        Finally
            If objMail IsNot Nothing Then
                objMail = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Follows the same flow as ShowEmailDialog, but Mailer reads the report data by running
    ''' strExportQuery against the MDB file named by strMDBName instead of a SQL server. The other
    ''' ShowEmailDialogForMDB arguments are passed as empty values, with the licensing mode last.
    ''' </summary>
    Public Function ShowEmailDialogEx(ByVal ReportName As String, ByVal ServerName As String, ByRef strExportQuery As String, ByVal IsInteractiveMode As Boolean,
                                    ByVal strMDBName As String) As Boolean
        Dim IsEvaluation As Boolean
        Dim lRowCount As Long
        Dim objMail As Mailer = Nothing


        Dim strConfigFromAddress As String = ""
        Dim strConfigFromServer As String = ""
        Dim strLicensingMode As String
        Dim strTotalUnits As String = ""
        strLicensingMode = ""
        Try

            mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")


            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                IsEvaluation = True
            Else
                IsEvaluation = False
            End If


            GetPreviousSettings(strConfigFromServer, strConfigFromAddress)

            If (String.Equals("NTFS Change Auditor", "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase)) Then
                strTotalUnits = mVariables.gstrChangeAuditorModuleTotalUnits
                strLicensingMode = mGlob.gstrChangeAuditorLicenseType
            Else
            End If

            If IsInteractiveMode Then

                ' Uses the same row-limit rule as ShowEmailDialog: "Unlimited" gives -1, a number
                ' gives that number, and blank gives EVAL_RECORD_COUNT.
                If strTotalUnits = "Unlimited" Then
                    lRowCount = -1

                ElseIf Not ISEmpty(strTotalUnits) Then
                    lRowCount = CLng(strTotalUnits)
                Else
                    lRowCount = EVAL_RECORD_COUNT
                End If
                objMail = New Mailer(mVariables.gstrCurrentModuleName, mVariables.gstrCurrentModuleShortName, mVariables.gstrCurrentModuleVersion, ReportName, System.IO.Path.Combine(mGlob.CurrentPath("", True), "Export"), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), IsEvaluation, CInt(lRowCount), strConfigFromServer, strConfigFromAddress)
                objMail.AddReportHeader("Report Name", ReportName)
                objMail.AddReportHeader("Source", ServerName)
                ReportName = ReportName.Replace(":", "-")
                ReportName = ReportName.Replace("/", "-")
                ReportName = ReportName.Replace("=", "-")

                Dim strResult = objMail.ShowEmailDialogForMDB(strExportQuery, strMDBName, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", Nothing, strLicensingMode)

                Select Case strResult

                    Case 1
                        mGlob.WriteToLog(Err.Number, "Error occured while sending mail" & If(String.IsNullOrEmpty(strfromaddress), ".", " to " & strfromaddress & "."), "NTFSSecurityManagementSuite-Main-mGlob", "ShowEmailDialog")
                    Case 0
                        If String.Compare(objMail.SMTPServerName, strConfigFromServer, True, CultureInfo.InvariantCulture) <> 0 OrElse String.Compare(objMail.FromAddress, strConfigFromAddress, True, CultureInfo.InvariantCulture) <> 0 Then
                            StoreConfigSettings(objMail.SMTPServerName, objMail.FromAddress)
                        End If

                End Select
            End If
            Exit Function
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "ShowEmailDialogEx")
        Finally
            If objMail IsNot Nothing Then
                objMail = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs an interactive export of strQuery from a SQL database through the report-services Main
    ''' object, but only when iReportViewerShowType is ShowExportDialog; any other show type returns
    ''' False without exporting. The result is True only when the export and its end step both
    ''' finish without an exception.
    ''' </summary>
    Public Function ShowExportViewer(ByVal strQuery As String, ByVal iReportViewerShowType As NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum, ByVal strReportName As String,
                                     ByVal strReportSource As String, ByVal strSQLDBName As String, ByVal strServerName As String, ByVal strUserName As String,
                                     ByVal strPassword As String, ByVal AuthType As AuthenticationMode2, ByVal ColumnCount As Integer, Optional ByVal strReportDescription As String = "") As Boolean
        Dim IsEvaluation As Boolean
        Dim lRowCount As Long
        Dim objHeaders As Dictionary(Of String, String) = Nothing
        Dim objReportElement As Object = Nothing
        Dim strTotalUnits As String
        Dim bResult As Boolean = False
        Dim _LicenseType As String
        Dim objMain As Pelvera.ReportServices.Main = Nothing
        Try
            mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")
            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                IsEvaluation = True
            Else
                IsEvaluation = False
            End If
            Cursor.Current = Cursors.WaitCursor
            objHeaders = New Dictionary(Of String, String)()
            ' The name is cleaned before it goes into the headers and to Main, turning ':', '/'
            ' and '=' into '-'; for example, "Shares: A/B" becomes "Shares- A-B".
            strReportName = strReportName.Replace(":", "-")
            strReportName = strReportName.Replace("/", "-")
            strReportName = strReportName.Replace("=", "-")
            ' Headers are built in a fixed order: Report Name always, Source only when given, and
            ' Description only when non-empty.
            If String.IsNullOrEmpty(strReportSource) Then
                With objHeaders
                    .Add("Report Name", strReportName)
                End With
            Else
                With objHeaders
                    .Add("Report Name", strReportName)
                    .Add("Source", strReportSource)
                End With
            End If
            If Not String.IsNullOrEmpty(strReportDescription) Then
                objHeaders.Add("Description", strReportDescription)
            End If

            strTotalUnits = ""
            _LicenseType = ""
            If (String.Equals("NTFS Change Auditor", "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase)) Then
                strTotalUnits = mVariables.gstrChangeAuditorModuleTotalUnits
                _LicenseType = NTFSSecurityManagementSuiteCommon.mGlob.gstrChangeAuditorLicenseType
            End If
            If iReportViewerShowType = NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog Then
                ' Applies the same row-limit rule as the mail dialogs, but Main takes the Long
                ' directly, with no CInt narrowing.
                If strTotalUnits = "Unlimited" Then
                    lRowCount = -1

                ElseIf Not ISEmpty(strTotalUnits) Then
                    lRowCount = CLng(strTotalUnits)

                Else
                    lRowCount = EVAL_RECORD_COUNT
                End If
                objMain = New Pelvera.ReportServices.Main("NTFS Change Auditor", "NTFSChangeAuditor", "2.0.0", mGlob.CurrentPath("", True), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), IsEvaluation, strReportName, DateTime.Now.ToString(CultureInfo.InvariantCulture), objReportElement, objHeaders, lRowCount, "", False, ColumnCount, _LicenseType, False)
                ' The export runs only when objReportElement is not Nothing after Main is
                ' constructed; otherwise bResult stays False. EndCustomExportprocess follows the
                ' data export on the same element.
                If objReportElement IsNot Nothing Then
                    objMain.ExportReportsInteractivewithSQL(objReportElement, strQuery, strSQLDBName, strServerName, AuthType, strUserName, strPassword)
                    objMain.EndCustomExportprocess(objReportElement)
                    bResult = True
                End If
            End If
            Exit Function
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "ShowExportViewer")
            bResult = False
        Finally
            If objMain IsNot Nothing Then
                objMain = Nothing
            End If
            If Not objReportElement Is Nothing Then objReportElement = Nothing
            ' Assigning the function name in Finally sets the return value, because the Exit
            ' Function in the Try still runs this block. On an exception, bResult has already been
            ' reset to False.
            ShowExportViewer = bResult
        End Try
    End Function


    ''' <summary>
    ''' MDB counterpart of ShowExportViewer, with the same header, row-limit and show-type rules.
    ''' The data comes from running strQuery against strMDBName, and EndCustomExportprocess is
    ''' called with an empty second argument.
    ''' </summary>
    Public Function ShowExportViewerEx(ByVal strQuery As String, ByVal iReportViewerShowType As NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum, ByVal strReportName As String,
                                  ByVal strReportSource As String, ByVal strMDBName As String, ByVal ColumnCount As Integer, Optional ByVal strReportDescription As String = "") As Boolean
        Dim IsEvaluation As Boolean
        Dim lRowCount As Long
        Dim objHeaders As Dictionary(Of String, String) = Nothing
        Dim objReportElement As Object = Nothing
        Dim strTotalUnits As String
        Dim bResult As Boolean = False
        Dim _LicenseType As String
        Dim objMain As Pelvera.ReportServices.Main = Nothing
        Try
            mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")

            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                IsEvaluation = True
            Else
                IsEvaluation = False
            End If
            Cursor.Current = Cursors.WaitCursor
            objHeaders = New Dictionary(Of String, String)()
            strReportName = strReportName.Replace(":", "-")
            strReportName = strReportName.Replace("/", "-")
            strReportName = strReportName.Replace("=", "-")
            If String.IsNullOrEmpty(strReportSource) Then
                With objHeaders
                    .Add("Report Name", strReportName)
                End With
            Else
                With objHeaders
                    .Add("Report Name", strReportName)
                    .Add("Source", strReportSource)
                End With
            End If
            If Not String.IsNullOrEmpty(strReportDescription) Then
                objHeaders.Add("Description", strReportDescription)
            End If
            strTotalUnits = ""
            _LicenseType = ""
            If (String.Equals("NTFS Change Auditor", "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase)) Then
                strTotalUnits = mVariables.gstrChangeAuditorModuleTotalUnits
                _LicenseType = NTFSSecurityManagementSuiteCommon.mGlob.gstrChangeAuditorLicenseType
            End If
            If iReportViewerShowType = NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog Then
                If strTotalUnits = "Unlimited" Then
                    lRowCount = -1

                ElseIf Not ISEmpty(strTotalUnits) Then
                    lRowCount = CLng(strTotalUnits)

                Else
                    lRowCount = EVAL_RECORD_COUNT
                End If
                objMain = New Pelvera.ReportServices.Main("NTFS Change Auditor", "NTFSChangeAuditor", "2.0.0", mGlob.CurrentPath("", True), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), IsEvaluation, strReportName, DateTime.Now.ToString(CultureInfo.InvariantCulture), objReportElement, objHeaders, lRowCount, "", False, ColumnCount, _LicenseType, False)
                If objReportElement IsNot Nothing Then
                    objMain.ExportReportsInteractivewithMDB(objReportElement, strMDBName, strQuery, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)
                    objMain.EndCustomExportprocess(objReportElement, "")
                    bResult = True
                End If
            End If
            Exit Function
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "ShowExportViewerEx")
            bResult = False
        Finally
            If objMain IsNot Nothing Then
                objMain = Nothing
            End If
            If Not objReportElement Is Nothing Then objReportElement = Nothing
            ShowExportViewerEx = bResult
        End Try
    End Function

    ''' <summary>
    ''' Loads saved search-event templates from SearchEventsTemplatesSettings.xml in the Settings
    ''' folder. Without the file, the result is the table prepared by SetReportHeader. With the
    ''' file, the result is its tblSearchEventsSettings table, or Nothing when that table is absent,
    ''' has no rows, or reading fails.
    ''' </summary>
    Public Function GetSearchEventsTemplatesFromXML() As DataTable
        Dim dsLoadLicenses As New DataSet
        Dim tblLoadLicenses As New DataTable("tblSearchEventsSettings")
        Dim dt_Row As DataRow = Nothing
        Dim strFName As String
        Try
            strFName = Path.Combine(mGlob.CurrentPath("Settings", True), "SearchEventsTemplatesSettings.xml")
            SetReportHeader("Search Events Templates", tblLoadLicenses)
            If File.Exists(strFName) Then
                Dim objReaderSettings As New XmlReaderSettings()
                ' Prohibiting DTDs and removing the resolver stops the reader from processing
                ' document type declarations or fetching external resources while the settings
                ' file is parsed.
                objReaderSettings.DtdProcessing = DtdProcessing.Prohibit
                objReaderSettings.XmlResolver = Nothing
                Using objReader As XmlReader = XmlReader.Create(strFName, objReaderSettings)
                    dsLoadLicenses.ReadXml(objReader)
                End Using
                ' The table is looked up by name, so a file whose rows use a different table name
                ' yields Nothing.
                tblLoadLicenses = dsLoadLicenses.Tables("tblSearchEventsSettings")
                If tblLoadLicenses IsNot Nothing AndAlso tblLoadLicenses.Rows.Count <= 0 Then tblLoadLicenses = Nothing
            End If
            Exit Function
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetSearchTemplatesFromXML")
            tblLoadLicenses = Nothing
        Finally
            ' The return value is assigned here so it is set on both the normal path and the error
            ' path.
            GetSearchEventsTemplatesFromXML = tblLoadLicenses
            If tblLoadLicenses IsNot Nothing Then
                tblLoadLicenses.Dispose()
                dsLoadLicenses.Dispose()
            End If
            dt_Row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills objEveSettings from the template whose Report Name matches StrSearchTemplateName. When
    ''' no template matches, objEveSettings is left as the caller passed it. When several match,
    ''' each row overwrites the previous one, so the last match wins.
    ''' </summary>
    Public Sub GetSearchEventsTemplateDetails(ByVal StrSearchTemplateName As String, ByRef objEveSettings As NTFSSECURITYMANAGEMENTSUITE.SearchEventsSettings)
        Dim tblAlerts As DataTable = Nothing
        Dim foundRows As DataRow()
        Dim objRow As DataRow
        foundRows = Nothing
        Try
            tblAlerts = GetSearchEventsTemplatesFromXML()
            If (tblAlerts IsNot Nothing) AndAlso (tblAlerts.Rows.Count > 0) Then
                ' The name is passed through Quotes before it is placed in the DataTable.Select
                ' filter expression.
                foundRows = tblAlerts.Select("[Report Name]=" & Quotes(StrSearchTemplateName))
                If (foundRows IsNot Nothing) AndAlso (foundRows.Length > 0) Then
                    objEveSettings = New NTFSSECURITYMANAGEMENTSUITE.SearchEventsSettings
                    For Each objRow In foundRows
                        With objEveSettings
                            ' These conversions need every column present and convertible. A
                            ' missing column or unparsable date throws and is logged by the Catch,
                            ' leaving the caller with the new objEveSettings holding only the
                            ' fields set before the failure.
                            .SelectEntireDB = CBool(objRow("Search EntireDB"))
                            .StartDate = CDate(objRow("From Date"))
                            .ToDate = CDate(objRow("To Date"))
                            .EventIDs = CStr(objRow("Event IDs"))
                            .HostNames = CStr(objRow("Host Names"))
                            .ReportName = CStr(objRow("Report Name"))
                        End With
                    Next
                    foundRows = Nothing
                End If
                tblAlerts.Clear()
                tblAlerts = Nothing
            End If
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetSearchTemplateDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any configured alert listens for an event ID the given report type depends
    ''' on. Returns False when GetAlertSettingsFromXML yields Nothing or the report type has no case
    ''' below.
    ''' </summary>
    Public Function IsEventConfigured(ByVal strReportID As AuditReportType) As Boolean
        Dim bResult As Boolean = False
        Dim lstAlertSettings As List(Of ListenerMissionSettings) = GetAlertSettingsFromXML()
        Dim lstEventIDs As New List(Of String)
        If lstAlertSettings IsNot Nothing Then
            For iIndex As Integer = 0 To lstAlertSettings.Count - 1
                ' Each EventIDInfo entry is cast to EventInfoForAlerts. An entry of another type
                ' makes CType throw, and since this function has no handler, the exception reaches
                ' the caller.
                For Each objEventInfo As EventInfoSpecification In lstAlertSettings(iIndex).EventIDInfo
                    lstEventIDs.Add(CType(objEventInfo, EventInfoForAlerts).EventID)
                Next
            Next
            ' IDs from all alert settings are merged and de-duplicated, so the checks below ask
            ' whether any alert covers an ID, not which alert does.
            lstEventIDs = lstEventIDs.Distinct().ToList()
            ' Single report types need one ID, and PermissionChange and OwnerChange share "4670".
            ' ShareAllChanges needs any of the four share IDs, and UserActivity needs any of those
            ' or "4663" or "4670". For example, alerts holding only "4663" and "5140" give True
            ' for UserActivity, FileSystemActivity and SharesAccess, but False for
            ' PermissionChange.
            Select Case strReportID
                Case AuditReportType.SharesAccess
                    If lstEventIDs.Contains("5140") Then bResult = True
                Case AuditReportType.SharesAdded
                    If lstEventIDs.Contains("5142") Then bResult = True
                Case AuditReportType.SharesDeleted
                    If lstEventIDs.Contains("5144") Then bResult = True
                Case AuditReportType.SharesModified
                    If lstEventIDs.Contains("5143") Then bResult = True
                Case AuditReportType.FileSystemActivity
                    If lstEventIDs.Contains("4663") Then bResult = True
                Case AuditReportType.PermissionChange, AuditReportType.OwnerChange
                    If lstEventIDs.Contains("4670") Then bResult = True
                Case AuditReportType.ShareAllChanges
                    If lstEventIDs.Contains("5140") Or lstEventIDs.Contains("5142") Or lstEventIDs.Contains("5143") Or lstEventIDs.Contains("5144") Then bResult = True
                Case AuditReportType.UserActivity
                    If lstEventIDs.Contains("5140") Or lstEventIDs.Contains("5142") Or lstEventIDs.Contains("5143") Or lstEventIDs.Contains("5144") Or lstEventIDs.Contains("4663") Or lstEventIDs.Contains("4670") Then bResult = True
            End Select
            Return bResult
        End If
        Return False
    End Function


End Module
End Namespace
