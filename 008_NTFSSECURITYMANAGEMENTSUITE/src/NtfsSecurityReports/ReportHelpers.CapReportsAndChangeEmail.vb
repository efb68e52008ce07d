' Writes an apply or revoke history row into the CAP history table for the ViewReport resource,
' binds the shared data handler to a report viewer form and resets viewer state when it closes,
' opens the mail dialog for a report query, and reads saved grant searches with their
' descriptions. The database routines branch on ADConnectionManager.BackEndDatabase: the Access
' path uses plain table names with an ADODB connection, the other path uses resource-prefixed
' table names with the Ex helpers. Each opens a connection, then a recordset, and closes them in
' reverse order. The database and mail routines catch failures and log them through WriteToLog
' instead of raising them.
Imports System.Globalization
Imports Pelvera.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon


Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Builds one history row from the inputs, clears earlier rows that match the delete filter,
    ''' then appends the row. Any exception, including one from an empty string in selectedoptions,
    ''' is logged and no row is written.
    ''' </summary>
    Public Sub AddApplyCAPReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal Reportname As String, _
                         ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim Objcon As Object = Nothing
        Dim Objrs As Object = Nothing
        Dim DbOpen As Boolean = False
        Dim Recordset As Boolean = False
        Dim PdComp As String = Nothing
        Dim PdUser As String = Nothing
        Dim PdDate As String = Nothing
        Dim PdFiles As String = Nothing
        Dim PdGroups As String = Nothing
        Dim lastchar As Char
        Try
            Dim runtime As Date
            runtime = DateTime.Now
            ' The invariant culture makes the "G" pattern give month/day/year with 24-hour time,
            ' whatever the machine's regional settings.
            PdDate = String.Format(runtime.ToString("G", CultureInfo.InvariantCulture))

            ' Each option gets a trailing period if it lacks one, and options are joined by single
            ' spaces, so {"Read", "Write."} gives "Read. Write.". PdGroups starts as Nothing,
            ' which VB treats as equal to "", so the first option gets no leading space.
            For Each s As String In selectedoptions
                ' Substring(Length - 1) throws on an empty string, which ends the whole method
                ' through the Catch.
                lastchar = s.Substring(s.Length - 1, 1)
                If lastchar <> "." Then
                    s = s + "."

                End If
                If PdGroups <> "" Then PdGroups = PdGroups & " "
                PdGroups = PdGroups & s

            Next

            ' Paths are joined with ", ", so {"C:\A", "D:\B"} gives "C:\A, D:\B".
            For Each sp As String In pathlst
                If PdUser <> "" Then PdUser = PdUser & ", "
                PdUser = PdUser & sp
            Next

            If IsErrorFreeStatus = True Then
                PdComp = "Task Completed Successfully"
            Else
                ' Error texts are appended back to back with no separator, so {"x", "y"} gives the
                ' header line, a line break, then "Errors: xy".
                PdComp = "Task completed with the following errors." & vbCrLf
                PdComp = PdComp & "Errors: "
                For Each status In ErrorDescription
                    PdComp = PdComp & status

                Next
            End If
            ' Rows matching the filter are removed before the connection used for the insert is
            ' opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("tblCAPHistory", GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                Objcon = CreateObject("ADODB.Connection")
                DbOpen = OpenConnection(Objcon, GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblCAPHistory]", GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                DbOpen = OpenDBConnectionEx(Objcon, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If

            If DbOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Objrs = CreateObject("ADODB.Recordset")
                    ' The 1=2 condition returns the table's columns with no rows, so the recordset
                    ' is ready for AddNew without reading existing history.
                    Recordset = OpenRecordSet(Objrs, "Select * from [tblCAPHistory] where 1=2", Objcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Recordset = OpenRecordsetEx(Objcon, Objrs, "Select * from [ViewReporttblCAPHistory] where 1=2")
                End If

                If Recordset = True Then

                    Err.Clear()

                    If Err.Number = 0 Then

                        Objrs.AddNew()

                        Objrs("TaskName") = Managertask
                        Objrs("Share Path") = PdUser
                        Objrs("Policy Name") = policyname
                        Objrs("Action Performed") = PdGroups
                        Objrs("Date") = PdDate
                        Objrs("Task Status") = PdComp
                        ' Update commits the single new row; the column names must match the
                        ' history table exactly, including the spaces in "Share Path" and the
                        ' others.
                        Objrs.Update()
                    End If

                    ' The recordset is closed before its connection, using the helper that matches
                    ' the backend that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(Objrs, True)
                    Else
                        CloseRecordsetEx(Objrs)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(Objcon)
                Else
                    CloseDBConnectionEx(Objcon)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddApplyCAPReport")
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as AddApplyCAPReport, writing to the same history table; only the name passed to
    ''' WriteToLog differs.
    ''' </summary>
    Public Sub AddRevokeCAPReport(ByVal Managertask As String, ByVal pathlst As List(Of String), ByVal policyname As String, ByVal Reportname As String, _
                         ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim Objcon As Object = Nothing
        Dim Objrs As Object = Nothing
        Dim DbOpen As Boolean = False
        Dim Recordset As Boolean = False
        Dim PdComp As String = Nothing
        Dim PdUser As String = Nothing
        Dim PdDate As String = Nothing
        Dim PdFiles As String = Nothing
        Dim PdGroups As String = Nothing
        Dim lastchar As Char
        Try
            Dim runtime As Date
            runtime = DateTime.Now
            ' Invariant "G" formatting keeps the stored date text the same on every machine.
            PdDate = String.Format(runtime.ToString("G", CultureInfo.InvariantCulture))

            ' Options are terminated with a period and space-joined, for example {"Deny"} gives
            ' "Deny.". An empty option throws here and aborts the row.
            For Each s As String In selectedoptions
                lastchar = s.Substring(s.Length - 1, 1)
                If lastchar <> "." Then
                    s = s + "."

                End If
                If PdGroups <> "" Then PdGroups = PdGroups & " "
                PdGroups = PdGroups & s

            Next

            ' Paths are comma-joined in list order, starting with no separator because PdUser is
            ' Nothing.
            For Each sp As String In pathlst
                If PdUser <> "" Then PdUser = PdUser & ", "
                PdUser = PdUser & sp
            Next

            If IsErrorFreeStatus = True Then
                PdComp = "Task Completed Successfully"
            Else
                PdComp = "Task completed with the following errors." & vbCrLf
                PdComp = PdComp & "Errors: "
                ' Each error text is appended directly after "Errors: " with nothing between
                ' entries.
                For Each status In ErrorDescription
                    PdComp = PdComp & status

                Next
            End If
            ' The matching rows are cleared through a separate helper before this method opens its
            ' own connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("tblCAPHistory", GObj_DataHandler.DbName("ViewReport"), "[TaskName] = ViewReport")
                Objcon = CreateObject("ADODB.Connection")
                DbOpen = OpenConnection(Objcon, GObj_DataHandler.DbName("ViewReport"))
            Else
                ZapSQLTable("[ViewReporttblCAPHistory]", GObj_DataHandler.SingleSQLDbName("ViewReport"), "[TaskName] =ViewReport")
                DbOpen = OpenDBConnectionEx(Objcon, GObj_DataHandler.SingleSQLDbName("ViewReport"))
            End If

            If DbOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Objrs = CreateObject("ADODB.Recordset")
                    ' Opening with a condition that is never true yields an empty recordset
                    ' carrying only the column layout for AddNew.
                    Recordset = OpenRecordSet(Objrs, "Select * from [tblCAPHistory] where 1=2", Objcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Recordset = OpenRecordsetEx(Objcon, Objrs, "Select * from [ViewReporttblCAPHistory] where 1=2")
                End If

                If Recordset = True Then

                    Err.Clear()

                    If Err.Number = 0 Then

                        Objrs.AddNew()

                        Objrs("TaskName") = Managertask
                        Objrs("Share Path") = PdUser
                        Objrs("Policy Name") = policyname
                        Objrs("Action Performed") = PdGroups
                        Objrs("Date") = PdDate
                        Objrs("Task Status") = PdComp
                        ' Update writes the row; no row is written if OpenRecordSet or
                        ' OpenRecordsetEx returned False.
                        Objrs.Update()
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(Objrs, True)
                    Else
                        CloseRecordsetEx(Objrs)
                    End If

                End If
                ' The connection is closed through the helper matching the backend, after the
                ' recordset.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(Objcon)
                Else
                    CloseDBConnectionEx(Objcon)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddRevokeCAPReport")
        End Try
    End Sub

    ''' <summary>
    ''' Points the shared GObj_DataHandler at the given form and its dgvReportViewer grid and clears
    ''' its domain and host, so later data handling acts on this viewer. AFrm is late bound and must
    ''' expose dgvReportViewer and tvwEnterprise.
    ''' </summary>
    Public Sub SetDataHandlerforViewReport(ByRef AFrm As Object, ByVal AStr_Resource As String)

        With AFrm
            GObj_DataHandler.GFrm = AFrm
            GObj_DataHandler.GGrid = .dgvReportViewer
            GObj_DataHandler.GStr_Domain = ""
            GObj_DataHandler.GStr_Host = ""
            GObj_DataHandler.GStr_Resource = AStr_Resource
            ' For "ViewReport" the tab and tree selection are left unchanged; any other resource
            ' selects its tab and reapplies the current tree node.
            If (GObj_DataHandler.GStr_Resource <> "ViewReport") And (GObj_DataHandler.GStr_Resource <> "ViewReport") Then

                SetTabSel(AFrm, AStr_Resource, False)
                ' SetNodeSel is only called when a node is selected, so an empty tree selection is
                ' skipped.
                If .tvwEnterprise.SelectedNode IsNot Nothing Then
                    SetNodeSel(.tvwEnterprise.SelectedNode)
                End If
            End If


        End With
    End Sub

    ''' <summary>
    ''' Clears the cancelled, filtered and customized flags and marks the viewer as having no data,
    ''' so the next viewer starts from a clean state.
    ''' </summary>
    Public Sub FormUnLoadforViewReport()
        MainForm.SetCancelled(False)
        MainForm.SetFiltered(False)
        MainForm.SetCustomized(False)
        ' The shared open-window count goes down by one for each call, so it must run exactly once
        ' for each viewer that closes.
        GI_ActiveWindows = GI_ActiveWindows - 1
        MainForm.SetDataAvailableforReportViewer(False)
    End Sub

    ''' <summary>
    ''' Shows the mail dialog for strQuery run against strDBFullPath, with report headers built from
    ''' the arguments, and saves the mail settings the user entered. strDomainName and strHostName
    ''' default to the text "Nothing", which the header logic below treats as absent.
    ''' </summary>
    Public Function EmailReportViewerDataEXForPermissionChangeData(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, _
                                                               ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal SelectionMode As String, _
                                                               Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", _
                                                                    Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, _
                                                                    Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean

        Dim bEval As Boolean
        Dim bFlag As Boolean
        Dim bMailFlg As Boolean
        Dim ReportHeaderName As String = ""
        Dim iRetVal As Integer = 0
        Dim objMailReportDlg As Mailer
        Dim dsCurrentData As DataSet = Nothing
        Dim ds As Object = Nothing
        Dim eventdet As Object = New Object()
        Dim username As String = String.Empty
        Dim bErrorFlag As Short = Nothing
        Dim SMTPServerAddress As String = String.Empty
        Dim lastsentaddress As String = String.Empty
        Dim GI_EVAL_RECORD_COUNT As Long
        Dim ExcludedProducts As String() = Nothing

        Try
            ' bEval is True only when gFennodexEvalType is unlicensed once CheckEval has run. It is
            ' passed to the mailer together with the record limit below.
            CheckEval(False, mVariables.gstrCurrentModuleName, mVariables.gstrCurrentModuleVersion)
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                bEval = True
            Else
                bEval = False
            End If

            ' ObjFrm is late bound and must expose ReportHeaderName.
            ReportHeaderName = ObjFrm.ReportHeaderName
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            LockWindowUpdate(0)
            ''validating Invalid text in the report name
            If ReportHeaderName.Contains("/") Or _
            ReportHeaderName.Contains("\") Or _
            ReportHeaderName.Contains("|") Or _
            ReportHeaderName.Contains("<>") Or _
            ReportHeaderName.Contains("*") Or _
            ReportHeaderName.Contains("?") Or _
            ReportHeaderName.Contains(":") Or _
            ReportHeaderName.Contains(Chr(34)) Then

                ' Characters not allowed in file names become underscores; "<>" is only replaced
                ' as a pair, so a lone "<" or ">" stays. For example "Q1: A/B" becomes "Q1_ A_B".
                ReportHeaderName = ReportHeaderName.Replace("/", "_")
                ReportHeaderName = ReportHeaderName.Replace("\", "_")
                ReportHeaderName = ReportHeaderName.Replace("|", "_")
                ReportHeaderName = ReportHeaderName.Replace("<>", "_")
                ReportHeaderName = ReportHeaderName.Replace("*", "_")
                ReportHeaderName = ReportHeaderName.Replace("?", "_")
                ReportHeaderName = ReportHeaderName.Replace(":", "_")
                ReportHeaderName = ReportHeaderName.Replace(Chr(34), "_")
            End If

            ' Fetches the last SMTP server and sender address, which are passed to the Mailer to
            ' prefill the dialog.
            GetPreviousSettings(SMTPServerAddress, lastsentaddress)

            Dim strTotalUnits As String
            Dim strAvailableLicense As String
            strTotalUnits = ""
            strAvailableLicense = ""

            If String.Equals("NTFS Security Manager", "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                If Not IsNothing(mVariables.gstrManagerModuleTotalUnits) Then
                    strTotalUnits = CType(mVariables.gstrManagerModuleTotalUnits, String)
                End If
                strAvailableLicense = gstrManagerLicenseType
            End If

            ' "Unlimited" gives -1; a numeric text such as "500" converts to 500; an empty value
            ' falls back to EVAL_RECORD_COUNT. Non-numeric text fails the conversion and the whole
            ' method goes to the Catch.
            If strTotalUnits = "Unlimited" Then
                GI_EVAL_RECORD_COUNT = -1
            Else
                If Not ISEmpty(strTotalUnits) Then
                    GI_EVAL_RECORD_COUNT = strTotalUnits
                Else
                    GI_EVAL_RECORD_COUNT = EVAL_RECORD_COUNT
                End If
            End If
            ' The Mailer gets the report name, working folder, error log path, evaluation flag,
            ' record limit and the previous mail settings.
            objMailReportDlg = New Mailer("NTFS Security Manager", "NTFSSecurityManager", "3.1.0", ReportHeaderName, CurrentPath("", True), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bEval, GI_EVAL_RECORD_COUNT, SMTPServerAddress, lastsentaddress)

            bMailFlg = True

            If bMailFlg = True Then

                ' Replacing strings in the Report Name before saving.
                ReportHeaderName = ReportHeaderName.Replace(":", "-")
                ' After the earlier pass, ":" and "/" are already underscores, so of these three
                ' only "=" still changes here.
                ReportHeaderName = ReportHeaderName.Replace("/", "-")
                ReportHeaderName = ReportHeaderName.Replace("=", "-")

                objMailReportDlg.AddReportHeader("Report Name", ReportHeaderName)
                If (Not String.IsNullOrEmpty(ReportGeneratedDate)) Then
                    objMailReportDlg.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' The block runs when at least one of the two is non-empty and at least one
                ' differs from "Nothing"; the domain is shown when non-empty, otherwise the
                ' server. For example domain "" and host "SRV1" gives the header "Server " with
                ' "SRV1".
                If (Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName)) AndAlso (strDomainName <> "Nothing" Or strHostName <> "Nothing") Then
                    If strDomainName <> "" Then
                        objMailReportDlg.AddReportHeader("Domain ", strDomainName)
                    Else
                        objMailReportDlg.AddReportHeader("Server ", strHostName)
                    End If
                End If
                If Not String.IsNullOrEmpty(SelectionMode) Then
                    objMailReportDlg.AddReportHeader("View Mode", SelectionMode)
                End If

                ' FromDate and ToDate are converted to text for the empty check and for the header
                ' values.
                If Not String.IsNullOrEmpty(FromDate) And Not String.IsNullOrEmpty(ToDate) Then

                    With objMailReportDlg
                        .AddReportHeader("From", FromDate)
                        .AddReportHeader("To", ToDate)
                    End With
                End If

            End If
            ' Passing strAvailableLicense lets the dialog work with the license type read above;
            ' most other arguments are left empty or Nothing.
            iRetVal = objMailReportDlg.ShowEmailDialogForMDB(strQuery, strDBFullPath, _
                                                             False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, _
                                                             "", "", Nothing, strAvailableLicense)
            ' On a return of 0 or 2 with a sender address filled in, the server and sender are
            ' stored so GetPreviousSettings can prefill them next time.
            If iRetVal = 2 Or iRetVal = 0 Then
                If Not (String.IsNullOrEmpty(objMailReportDlg.FromAddress)) Then
                    StoreConfigSettings(objMailReportDlg.SMTPServerName, objMailReportDlg.FromAddress)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataExForPermissionData")
            bErrorFlag = 0
        Finally
            ' Runs on both success and failure; the return value is taken from bErrorFlag.
            objMailReportDlg = Nothing
            bFlag = bErrorFlag
            dsCurrentData = Nothing
        End Try
        Return bFlag

    End Function


    ''' <summary>
    ''' Returns task names mapped to their descriptions from the grant search reports table of the
    ''' given resource's database. It returns an empty dictionary when the connection or recordset
    ''' cannot be opened.
    ''' </summary>
    Public Function LoadSavedReportsforGrant(ByVal PERMISSION_MANAGER As String) As Dictionary(Of String, String)
        Dim Objcon As Object = Nothing
        Dim Objrs As Object = Nothing
        Dim DbOpen As Boolean = False
        Dim Recordset As Boolean = False
        Dim htSaveReport As New Dictionary(Of String, String)

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Objcon = CreateObject("ADODB.Connection")
                DbOpen = OpenConnection(Objcon, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                DbOpen = OpenDBConnectionEx(Objcon, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If


            If DbOpen = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Objrs = CreateObject("ADODB.Recordset")
                    ' Reads the whole table forward only, since each row is visited once.
                    Recordset = OpenRecordSet(Objrs, "Select * from [tblGrantSearchReports]", Objcon, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    Recordset = OpenRecordsetEx(Objcon, Objrs, "Select * from [PermissionManagertblGrantSearchReports]")
                End If

                If Recordset = True Then
                    Err.Clear()

                    While Not Objrs.Eof
                        ' Rows with a null task name are skipped, and UNSAVED_SEARCH is excluded
                        ' whatever its letter case.
                        If Not IsDBNull(Objrs("TaskName").value) Then
                            If Not String.Equals(Objrs("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) Then
                                ' Dictionary.Add throws on a repeated task name; the Catch then
                                ' logs it and the entries read up to that row are returned.
                                htSaveReport.Add(Objrs("TaskName").value, Objrs("Description").value)
                            End If
                        End If
                        Objrs.MoveNext()
                    End While

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(Objrs, True)
                    Else
                        CloseRecordsetEx(Objrs)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(Objcon)
                Else
                    CloseDBConnectionEx(Objcon)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadSavedSearchReportsforGrant")
        End Try
        ' Assigning to the function name sets the return value, so this runs after the Catch as
        ' well.
        LoadSavedReportsforGrant = htSaveReport
    End Function

End Module
End Namespace
