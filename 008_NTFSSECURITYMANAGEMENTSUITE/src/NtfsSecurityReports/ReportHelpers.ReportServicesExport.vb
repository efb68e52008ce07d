' Exports and emails report data through a report-services object and a mailer, choosing a path by
' the configured back-end database (Access or SQL Server) and by whether the data is a comparison.
' Each function first works out the evaluation state and the current module's licence units, and
' turns them into a record cap: -1 for unlimited, the parsed number when units are given, or the
' evaluation record count otherwise. That cap is handed to the report object, mailer or export
' settings before any query runs, along with header label/value pairs such as report name,
' generation date, source, and domain or server. Comparison reports also carry a font-colour map
' and a background-colour map, passed with the "Change Type" and "Color Type" column names, plus
' an optional legend line. Errors are written to the log, and the wait cursor and window lock are
' reset in the handlers.
Imports System.Globalization
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Exports one query, or the list in SQLQueryListExpEmail when it has entries, through the
    ''' report object, or to SQL when that format is selected. The result is True only once
    ''' EndCustomExportprocess has returned. Because the settings are passed ByRef, the caller sees
    ''' the changes made here: the renamed report name and any query appended to SQLQueryList.
    ''' </summary>
    Public Function ExportReportUsingReportServices(ByRef objExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo, ByVal strDatabaseName As String, ByVal strQuery As String, Optional ByVal IsCompareData As Boolean = False, Optional ByVal IsLegends As Boolean = False, Optional ByVal ColumnCount As Integer = 0) As Boolean
        Dim bEvalVerion As Boolean
        Dim objReports As Pelvera.ReportServices.Main = Nothing
        Dim stBasicInfo1 As Dictionary(Of String, String) = Nothing
        Dim objExport As NTFSSecurityManagementSuiteCommon.SQLExportInfo = Nothing
        Dim objappword As Object = Nothing
        Dim objFontProperty1 As Dictionary(Of String, String) = Nothing
        Dim objbgcolorMainReport As Dictionary(Of String, String) = Nothing
        Dim Legends As String = ""
        Dim bRet As Boolean = False
        Try
            Dim RecCount As Long
            Dim TotalUnits As String
            Dim licenseType As String
            Cursor.Current = Cursors.WaitCursor
            LockWindowUpdate(0)
            ' CheckEval is called before gFennodexEvalType is read, so the evaluation flag reflects
            ' that check.
            mGlob.CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                bEvalVerion = True
            Else
                bEvalVerion = False
            End If
            stBasicInfo1 = New Dictionary(Of String, String)
            ' Each key is added at most once, so Dictionary.Add cannot hit a duplicate here. The
            ' "Domain " and "Server " labels keep their trailing space, and it is passed on as
            ' part of the label.
            With stBasicInfo1
                .Add("Report Name", objExportSettings.ReportName)
                If Not String.IsNullOrEmpty(objExportSettings.ReportGenerateDate) Then
                    .Add("Generated on", objExportSettings.ReportGenerateDate)
                End If
                If IsCompareData Then
                    .Add("Source", objExportSettings.SourceName)
                End If
                ' Domain or Server is added when either value is non-empty. Domain is chosen
                ' whenever DomainName is non-empty.
                If Not String.IsNullOrEmpty(objExportSettings.DomainName) Or Not String.IsNullOrEmpty(objExportSettings.ServerName) Then
                    If objExportSettings.DomainName <> "" Then
                        .Add("Domain ", objExportSettings.DomainName)
                    Else
                        .Add("Server ", objExportSettings.ServerName)
                    End If
                End If
            End With
            ' The legend text is only used at the end, where it goes to EndCustomExportprocess
            ' after every export branch.
            If IsLegends Then
                Legends = "B- Base Shared Folder, C-Compare Shared Folder"
            End If
            ' The colour maps exist only for compare data. Otherwise they stay Nothing, and the
            ' non-compare calls below pass Nothing in their place anyway.
            If IsCompareData Then
                objFontProperty1 = New Dictionary(Of String, String)
                objbgcolorMainReport = New Dictionary(Of String, String)
                With objFontProperty1
                    .Add("Modified", "Blue")
                End With
                With objbgcolorMainReport
                    .Add("Yes", "LightGray")
                    .Add("No", "White")
                End With

            End If
            ' The slash in this one report name becomes an underscore. The new name is written
            ' back to the caller's settings and is also the title given to the report object.
            If String.Equals(objExportSettings.ReportName, "Folders affected/not affected by DAC Central Access Policies", StringComparison.InvariantCultureIgnoreCase) Then
                objExportSettings.ReportName = "Folders affected_not affected by DAC Central Access Policies"
            End If
            ' Both values start empty so that a module name matching none of the three comparisons
            ' falls through to the evaluation record count. The comparisons ignore case.
            TotalUnits = ""
            licenseType = ""
            If String.Equals(gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrManagerModuleTotalUnits
                licenseType = gstrManagerLicenseType
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrAuditorModuleTotalUnits
                licenseType = gstrAuditorLicenseType
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrChangeAuditorModuleTotalUnits
                licenseType = gstrChangeAuditorLicenseType
            End If
            ' Worked values: "Unlimited" gives -1, "250" gives 250, and empty text gives
            ' EVAL_RECORD_COUNT. Non-numeric text such as "abc" makes CLng throw, so the handler
            ' logs it and the function returns False.
            If TotalUnits = "Unlimited" Then
                RecCount = -1
            ElseIf Not (ISEmpty(TotalUnits)) Then
                RecCount = CLng(TotalUnits)
            Else
                RecCount = EVAL_RECORD_COUNT
            End If
            ' The integer argument after "HTML" is 1 only when the back end is SQL Server and the
            ' settings say SQL export is not supported; otherwise it is 0. objappword is still
            ' Nothing at this point and is passed to every later export call.
            objReports = New Pelvera.ReportServices.Main(gstrCurrentModuleName, gstrCurrentModuleShortName, gstrCurrentModuleVersion, CurrentPath("", True), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvalVerion, objExportSettings.ReportName, "", objappword, stBasicInfo1, RecCount, "HTML", If(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso Not objExportSettings.IsSQLExportSupported, 1, 0), ColumnCount, licenseType, False)

            ' On the Access path, a non-empty SQLQueryListExpEmail replaces strQuery entirely.
            ' Each listed query is exported in turn against the same database file.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If objExportSettings.SQLQueryListExpEmail.Count > 0 Then
                    For Each strQuerydt As String In objExportSettings.SQLQueryListExpEmail
                        If IsCompareData Then
                            objReports.ExportReportsInteractivewithMDB(objappword, strDatabaseName, strQuerydt, True, objFontProperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolorMainReport, "Color Type", Nothing)

                        Else
                            objReports.ExportReportsInteractivewithMDB(objappword, strDatabaseName, strQuerydt, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)

                        End If
                    Next
                Else
                    If IsCompareData Then
                        objReports.ExportReportsInteractivewithMDB(objappword, strDatabaseName, strQuery, True, objFontProperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolorMainReport, "Color Type", Nothing)
                    Else
                        objReports.ExportReportsInteractivewithMDB(objappword, strDatabaseName, strQuery, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)
                    End If
                End If

            Else
                ' When SQL format is selected, the data goes through SQLExportInfo instead of the
                ' report object. lngTotalUnits carries the same record cap.
                If objReports.IsSQLFormatSelected Then
                    objExport = New NTFSSecurityManagementSuiteCommon.SQLExportInfo
                    objExport.lngTotalUnits = RecCount
                    ' Outside evaluation, queries are exported. In evaluation, the grid contents
                    ' in objExportSettings.Grd are exported instead.
                    If Not bEvalVerion Then
                        ' strQuery is added only when the list is empty, so calling again with the
                        ' same settings does not add it twice. The addition stays in the caller's
                        ' list.
                        If objExportSettings.SQLQueryList.Count = 0 And Not String.IsNullOrEmpty(strQuery) Then
                            objExportSettings.SQLQueryList.Add(strQuery)
                        End If
                        ' Compare data makes no export call in this branch, and the success
                        ' message below is shown either way.
                        If Not IsCompareData Then
                            If objExportSettings.SQLQueryListExpEmail.Count > 0 Then
                                ' The timestamp uses the invariant culture, so its text does not
                                ' depend on the user's regional settings.
                                objExport.ExportTOSQLInInteractiveMode(objExportSettings.ReportName, objExportSettings.SQLQueryListExpEmail, DateTime.Now.ToString(CultureInfo.InvariantCulture), "", Nothing)
                            Else
                                objExport.ExportTOSQLInInteractiveMode(objExportSettings.ReportName, objExportSettings.SQLQueryList, DateTime.Now.ToString(CultureInfo.InvariantCulture), "", Nothing)
                            End If

                        End If
                    Else
                        objExport.ExportDataGridContentsToSQL(objExportSettings.Grd, objExportSettings.ReportName, DateTime.Now.ToString(CultureInfo.InvariantCulture), "", Nothing)
                    End If
                    MessageBox.Show("Report exported successfully.", "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' This is the SQL Server path through the report object. Connection details
                    ' (database name, server, authentication mode, user name and password) are
                    ' read from ADConnectionManager on each call.
                    If objExportSettings.SQLQueryListExpEmail.Count > 0 Then
                        For Each strQuerydt As String In objExportSettings.SQLQueryListExpEmail
                            If IsCompareData Then
                                objReports.ExportReportsInteractivewithSQL(objappword, strQuerydt, ADConnectionManager.GetSQLDBName(), ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, True, objFontProperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolorMainReport, "Color Type", Nothing)

                            Else
                                objReports.ExportReportsInteractivewithSQL(objappword, strQuerydt, ADConnectionManager.GetSQLDBName(), ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)

                            End If
                        Next
                    Else
                        If IsCompareData Then
                            objReports.ExportReportsInteractivewithSQL(objappword, strQuery, ADConnectionManager.GetSQLDBName(), ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, True, objFontProperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolorMainReport, "Color Type", Nothing)
                        Else
                            objReports.ExportReportsInteractivewithSQL(objappword, strQuery, ADConnectionManager.GetSQLDBName(), ADConnectionManager.SQLServerName, ADConnectionManager.CurrentAuthMode, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)
                        End If
                    End If
                End If
            End If
            ' Finishing runs after every branch, including the SQL-format one, and receives the
            ' legend text. bRet becomes True only after it returns.
            objReports.EndCustomExportprocess(objappword, Legends)
            bRet = True

        Catch ex As Exception
            ' Err.Number and Err.Description come from the Visual Basic Err object, which is
            ' filled in when the exception is caught.
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ExportReportUsingReportServices")
            bRet = False
        Finally
            objappword = Nothing
            objReports = Nothing
            stBasicInfo1 = Nothing
            ' The return value is assigned in Finally, so the function yields bRet whether or not
            ' an exception occurred.
            ExportReportUsingReportServices = bRet
        End Try
    End Function

    ''' <summary>
    ''' Emails comparison-report data. It builds a Mailer with the cleaned subject, stored SMTP
    ''' settings and the record cap, adds header lines, then shows the Access or SQL Server email
    ''' dialog for the queries joined by MakeQueryForMultiple. If the dialog returns status 0 or 2
    ''' and a sender address is set, the SMTP server and sender are stored.
    ''' </summary>
    Public Function EmailReportViewerDataExForComparedData(ByRef lstQuery As List(Of String), ByRef objExportSetting As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo, ByVal objFrm As Object, ByVal strDBFullPath As String, ByVal strModuleLongName As String, ByVal strModuleShortName As String, ByVal strModuleVersion As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing, Optional ByVal IsCompareReport As Boolean = False, Optional ByVal IsLegends As Boolean = False) As Boolean
        Dim bEvalVerion As Boolean
        Dim strServerPath As String = String.Empty
        Dim m_adors = Nothing
        Dim lstpermission As DataSet = Nothing
        Dim objResult As Object = New Object
        Dim MyMailer As Pelvera.DirectoryServices.Mailer
        Dim strSubject As String = ""
        Dim iRetVal As Integer = 0

        Dim SMTPServer As String = String.Empty
        Dim FieldValuesLength() As String = Nothing
        Dim emailAddress As String = String.Empty
        Dim bIsClipboard As Boolean = False
        Dim ResultSelect As Short = 0

        Dim objFontPropperty1 As Dictionary(Of String, String) = Nothing
        Dim objbgcolor As Dictionary(Of String, String) = Nothing

        Dim Legends As String = ""

        Try
            ' CheckEval is called before gFennodexEvalType is read, as in
            ' ExportReportUsingReportServices.
            mGlob.CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                bEvalVerion = True
            Else
                bEvalVerion = False
            End If

            strSubject = objExportSetting.ReportName
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' objFrm is typed Object, so .Handle is resolved at run time. The lock is released
            ' after the dialog returns or in the handler.
            LockWindowUpdate(objFrm.Handle.ToInt32)

            If IsCompareReport Then
                objFontPropperty1 = New Dictionary(Of String, String)
                objbgcolor = New Dictionary(Of String, String)
                With objFontPropperty1
                    .Add("Modified", "Blue")
                End With
                With objbgcolor
                    .Add("Yes", "LightGray")
                    .Add("No", "White")
                End With
            End If

            If IsLegends Then
                Legends = "B- Base Shared Folder, C-Compare Shared Folder"
            End If

            ' Each listed character becomes an underscore, and "<>" is replaced only as a pair.
            ' Example: "Folders affected/not affected" becomes "Folders affected_not affected".
            If strSubject.Contains("/") Or strSubject.Contains("\") Or strSubject.Contains("|") Or strSubject.Contains("<>") Or strSubject.Contains("*") Or strSubject.Contains("?") Or strSubject.Contains(":") Or strSubject.Contains("""") Then
                strSubject = strSubject.Replace("/", "_")
                strSubject = strSubject.Replace("\", "_")
                strSubject = strSubject.Replace("|", "_")
                strSubject = strSubject.Replace("<>", "_")
                strSubject = strSubject.Replace("*", "_")
                strSubject = strSubject.Replace("?", "_")
                strSubject = strSubject.Replace(":", "_")
                strSubject = strSubject.Replace("""", "_")
            End If
            ' The SMTP server and sender address loaded here are passed into the Mailer
            ' constructor below.
            GetPreviousSettings(SMTPServer, emailAddress)

            Dim RecCount As Long
            Dim TotalUnits As String = ""
            Dim licenseType As String = ""

            ' Unlike the export functions, the module is chosen from the strModuleLongName
            ' parameter rather than the current-module global.
            If String.Equals(strModuleLongName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrManagerModuleTotalUnits
                licenseType = gstrManagerLicenseType
            End If
            If String.Equals(strModuleLongName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrAuditorModuleTotalUnits
                licenseType = gstrAuditorLicenseType
            End If
            If String.Equals(strModuleLongName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrChangeAuditorModuleTotalUnits
                licenseType = gstrChangeAuditorLicenseType
            End If
            If TotalUnits = "Unlimited" Then
                RecCount = -1
            ElseIf Not (ISEmpty(TotalUnits)) Then
                RecCount = CLng(TotalUnits)
            Else
                RecCount = EVAL_RECORD_COUNT
            End If


            ' The Mailer receives the subject after the underscore replacement. The "Report Name"
            ' header gets the further-changed text below.
            MyMailer = New Pelvera.DirectoryServices.Mailer(strModuleLongName, strModuleShortName, strModuleVersion, strSubject, CurrentPath("Export", True), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEvalVerion, RecCount, SMTPServer, emailAddress)

            bIsClipboard = True
            If bIsClipboard Then
                ' ':' and '/' were already turned into '_' above, so only '=' changes at this
                ' step. Example: "A=B" becomes "A-B".
                strSubject = strSubject.Replace(":", "-")
                strSubject = strSubject.Replace("/", "-")
                strSubject = strSubject.Replace("=", "-")

                MyMailer.AddReportHeader("Report Name", strSubject)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    MyMailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                If IsCompareReport Then
                    MyMailer.AddReportHeader("Source", objExportSetting.SourceName)
                End If
                ' The optional domain and host default to the literal text "Nothing", not to a
                ' null reference. A header is added only when at least one of them differs from
                ' that text, and the domain is used whenever it is non-empty.
                If Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName) Then
                    If strDomainName <> "Nothing" Or strHostName <> "Nothing" Then
                        If strDomainName <> "" Then
                            MyMailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            MyMailer.AddReportHeader("Server ", strHostName)
                        End If
                    End If
                End If
            End If

            Dim iStatus As Integer = 0
            ' Both dialogs receive True for the comparison flags along with the colour maps, which
            ' are Nothing when IsCompareReport is False. Only the Access dialog is also given
            ' lstQuery itself.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                iStatus = MyMailer.ShowEmailDialogForMDB(MyMailer.MakeQueryForMultiple(lstQuery), strDBFullPath, True, objFontPropperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolor, "Color Type", Legends, lstQuery, licenseType)
            Else
                iStatus = MyMailer.ShowEmailDialog(MyMailer.MakeQueryForMultiple(lstQuery), ADConnectionManager.CurrentAuthMode, strDBFullPath, ADConnectionManager.SQLServerName,
                                               ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, True, objFontPropperty1, "Change Type", Nothing, Nothing, Nothing, True, objbgcolor, "Color Type", Legends, licenseType)
            End If


            ' Status 0 or 2 with a non-empty FromAddress is the only case that persists the
            ' mailer's SMTP server and sender address through StoreConfigSettings.
            If (iStatus = 2 Or iStatus = 0) AndAlso Not String.IsNullOrEmpty(MyMailer.FromAddress) Then
                Call StoreConfigSettings(MyMailer.SMTPServerName, MyMailer.FromAddress)
            End If
            LockWindowUpdate(0)

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataExForPermissionDataUpdated")
            LockWindowUpdate(0)
            ResultSelect = 0
        Finally
            MyMailer = Nothing
            ' The return value is set in Finally from ResultSelect, and the mailer and colour maps
            ' are released.
            EmailReportViewerDataExForComparedData = CBool(ResultSelect)
            lstpermission = Nothing
            objFontPropperty1 = Nothing
            objbgcolor = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shows the export options dialog for the given settings. On OK, it runs
    ''' InteractiveExportProcess over the grid while the parent form is locked. The evaluation flag
    ''' is read as last set, without calling CheckEval first.
    ''' </summary>
    Public Function ExportReportsUsingCustomExport(ByRef objExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo) As Boolean
        Dim bEvalVerion As Boolean
        Dim strServerPath As String = String.Empty
        Dim objResult As Object = New Object
        Dim strReportName As String = ""
        Dim stExcelWorkBook() As String = Nothing
        Dim bRet As Boolean = False
        Dim ResultSelect As Short = 0
        Try
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                bEvalVerion = True
            Else
                bEvalVerion = False
            End If
            ' IsEval and MaxEvalRecordCount are stored on the settings before the dialog opens, so
            ' both the dialog and the export read them.
            objExportSettings.IsEval = bEvalVerion
            Dim RecCount As Long
            Dim TotalUnits As String = ""

            If String.Equals(gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrManagerModuleTotalUnits
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrAuditorModuleTotalUnits
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                TotalUnits = gstrChangeAuditorModuleTotalUnits
            End If
            If TotalUnits = "Unlimited" Then
                RecCount = -1
            ElseIf Not (ISEmpty(TotalUnits)) Then
                RecCount = CLng(TotalUnits)
            Else
                RecCount = EVAL_RECORD_COUNT
            End If
            ' The unlimited value -1 converts to -1. A cap above Integer.MaxValue, such as
            ' 3000000000, makes CInt throw, and the handler catches it.
            objExportSettings.MaxEvalRecordCount = CInt(RecCount)
            strReportName = objExportSettings.ReportName
            Cursor.Current = Cursors.WaitCursor
            ' The options dialog gets the same settings object that the export process reads
            ' afterwards.
            Dim expOptions As New ExportOptions(objExportSettings)
            If expOptions.ShowDialog = Windows.Forms.DialogResult.OK Then


                ' The parent form stays locked for the whole grid export. The lock is released
                ' after the export or in the handler.
                LockWindowUpdate(objExportSettings.ParentForm.Handle.ToInt32)
                Dim objCustomExport As New InteractiveExportProcess
                ' The settings must be assigned before ExportFromGridView runs, because the export
                ' reads everything from this object.
                objCustomExport.objExportSettingsInfo = objExportSettings

                objCustomExport.ExportFromGridView()
                objCustomExport = Nothing

                LockWindowUpdate(0)
                ' The message is shown only on the OK path. Cancelling the dialog shows nothing.
                MessageBox.Show("Report exported successfully.", gstrMsgCap)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowReportViewerForPermissionReports")
            LockWindowUpdate(0)
            ResultSelect = 0
        Finally
            ' The result is assigned in Finally from ResultSelect.
            ExportReportsUsingCustomExport = CBool(ResultSelect)
        End Try
    End Function

End Module
End Namespace
